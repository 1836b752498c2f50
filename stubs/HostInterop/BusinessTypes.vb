' Stand-in for the mind-mapping host: the registry of business types add-ins register, with
' their menus and the definitions of their custom properties.

Namespace Mindjet.MindManager.Interop

    Public Class BusinessTypeRegistry

        Private ReadOnly l__Types As New List(Of BusinessType)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return l__Types.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As BusinessType
            Get
                Return l__Types(Index - 1)
            End Get
        End Property

        Public Function RegisterBusinessType(Uri As String, IconPath As String) As BusinessType
            Dim m_Type As New BusinessType(Uri)
            l__Types.Add(m_Type)
            Return m_Type
        End Function

        Public Sub UnRegisterBusinessType(Uri As String)
            l__Types.RemoveAll(Function(m_Type) m_Type.Uri = Uri)
        End Sub

    End Class

    Public Class BusinessType

        Private ReadOnly d__UiText As New Dictionary(Of MmBusinessTypeUi, String)
        Private ReadOnly m__ContextMenu As New Controls()
        Private ReadOnly m__DataContainerDefinition As New DataContainerDefinition()

        Public Event Refresh(pDocument As Document, pTopic As Topic)

        Friend Sub New(ByVal s_Uri As String)
            Uri = s_Uri
        End Sub

        Public ReadOnly Property Uri As String
        Public Property ToolTip As String = ""
        Public Property DataContainerType As MmDataContainerType

        ''' <summary>
        ''' The command the host runs for the type's Edit menu item.
        ''' </summary>
        Public Property Command As Command

        Public Sub SetUiText(Ui As MmBusinessTypeUi, Text As String)
            d__UiText(Ui) = Text
        End Sub

        ''' <summary>
        ''' Host side: the text set for a menu item of the type, or "" when none was set.
        ''' </summary>
        Public ReadOnly Property UiText(Ui As MmBusinessTypeUi) As String
            Get
                Dim s_Text As String = ""
                d__UiText.TryGetValue(Ui, s_Text)
                Return s_Text
            End Get
        End Property

        ''' <summary>
        ''' Commands the host adds to the context menu of a topic of this type.
        ''' </summary>
        Public ReadOnly Property ContextMenu As Controls
            Get
                Return m__ContextMenu
            End Get
        End Property

        Public ReadOnly Property DataContainerDefinition As DataContainerDefinition
            Get
                Return m__DataContainerDefinition
            End Get
        End Property

        ''' <summary>
        ''' Host side: the user chose the type's Refresh on a topic of this type. A handler that
        ''' throws is reported on the console.
        ''' </summary>
        Public Sub RaiseRefresh(pDocument As Document, pTopic As Topic)
            If RefreshEvent Is Nothing Then Return
            For Each d_Handler As RefreshEventHandler In RefreshEvent.GetInvocationList()
                Try
                    d_Handler.Invoke(pDocument, pTopic)
                Catch ex As Exception
                    p_ReportHandlerError("Refresh of business type " & Uri, ex)
                End Try
            Next
        End Sub

    End Class

    Public Class DataContainerDefinition

        Private ReadOnly m__CustomPropertiesDefinition As New CustomPropertiesDefinition()

        Friend Sub New()
        End Sub

        Public ReadOnly Property CustomPropertiesDefinition As CustomPropertiesDefinition
            Get
                Return m__CustomPropertiesDefinition
            End Get
        End Property

    End Class

    Public Class CustomPropertiesDefinition

        Private ReadOnly m__Collection As New CustomPropertyDefinitionCollection()

        Friend Sub New()
        End Sub

        Public Property ShortForm As Boolean

        ' The host asks these before it offers to define or show properties; the stand-in offers neither.
        Public Event CanDefineProperties(ByRef pCanDefineProperties As Boolean)
        Public Event CanShowBasicOrAllProperties(ByRef pCanShowBasicOrAllProperties As Boolean)

        Public ReadOnly Property CustomPropertyDefinitionCollection As CustomPropertyDefinitionCollection
            Get
                Return m__Collection
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The stand-in shows no custom properties, so a definition is handed out and not kept.
    ''' </summary>
    Public Class CustomPropertyDefinitionCollection

        Friend Sub New()
        End Sub

        Public Function AddCustomPropertyDefinition(Uri As String, Caption As String) As CustomPropertyDefinition
            Return New CustomPropertyDefinition()
        End Function

    End Class

    Public Class CustomPropertyDefinition

        Private ReadOnly m__Format As New CustomPropertyFormat()

        Friend Sub New()
        End Sub

        Public Property Basic As Boolean
        Public Property [ReadOnly] As Boolean

        Public ReadOnly Property Format As CustomPropertyFormat
            Get
                Return m__Format
            End Get
        End Property

    End Class

    Public Class CustomPropertyFormat

        Friend Sub New()
        End Sub

        Public Property FormatType As MmCustomPropertyFormatType
        Public Property MinimumIntegerLimit As Integer
        Public Property MaximumIntegerLimit As Integer

    End Class

End Namespace
