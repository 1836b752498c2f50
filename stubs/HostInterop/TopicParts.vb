' Stand-in for the mind-mapping host's interop library: the parts of a topic (task data, icons,
' text labels, notes, hyperlinks, colours, attribute bags, business data). Each change to a topic
' part raises ObjectModified (before and after) for the topic.

Imports System.Text.RegularExpressions

Namespace Mindjet.MindManager.Interop

    ''' <summary>
    ''' Attribute values of a map or topic, per namespace, in the order they were first set.
    ''' </summary>
    Friend Class AttributeStore

        Friend ReadOnly Bags As New Dictionary(Of String, Dictionary(Of String, String))

        Friend Function HasNamespace(ByVal s_Namespace As String) As Boolean
            Return Bags.ContainsKey(s_Namespace) AndAlso Bags(s_Namespace).Count > 0
        End Function

        Friend Function f_Bag(ByVal s_Namespace As String) As Dictionary(Of String, String)
            If Not Bags.ContainsKey(s_Namespace) Then Bags.Add(s_Namespace, New Dictionary(Of String, String))
            Return Bags(s_Namespace)
        End Function

        Friend Sub p_Clear()
            Bags.Clear()
        End Sub

    End Class

    ''' <summary>
    ''' The attributes of one namespace on a map or topic.
    ''' </summary>
    Public Class Attributes

        Private ReadOnly o__Store As AttributeStore
        Private ReadOnly s__Namespace As String
        Private ReadOnly m__Topic As Topic

        Friend Sub New(ByVal o_Store As AttributeStore, ByVal s_Namespace As String, ByVal m_Topic As Topic)
            o__Store = o_Store
            s__Namespace = s_Namespace
            m__Topic = m_Topic
        End Sub

        Private Sub p_Change(ByVal p_Change As Action)
            If m__Topic Is Nothing Then
                p_Change()
            Else
                m__Topic.p_Modify(p_Change)
            End If
        End Sub

        Public Function HasAttribute(ByVal Name As String) As Boolean
            Return o__Store.Bags.ContainsKey(s__Namespace) AndAlso o__Store.Bags(s__Namespace).ContainsKey(Name)
        End Function

        ''' <summary>
        ''' The stored value; an empty string when the attribute is not set.
        ''' </summary>
        Public Function GetAttributeValue(ByVal Name As String) As String
            If HasAttribute(Name) Then Return o__Store.Bags(s__Namespace)(Name)
            Return String.Empty
        End Function

        Public Sub SetAttributeValue(ByVal Name As String, ByVal Value As String)
            p_Change(Sub() o__Store.f_Bag(s__Namespace)(Name) = If(Value, String.Empty))
        End Sub

        Public Sub DeleteAttribute(ByVal Name As String)
            If HasAttribute(Name) Then p_Change(Sub() o__Store.Bags(s__Namespace).Remove(Name))
        End Sub

    End Class

    ''' <summary>
    ''' Task data of a topic. Complete -1 and the date #12/30/1899# mean "not set"; priority N is
    ''' MmTaskPriority N. Nothing is editable in a map opened read-only.
    ''' </summary>
    Public Class Task

        Friend Shared ReadOnly NoDate As Date = #12/30/1899#

        Private ReadOnly m__Topic As Topic
        Friend CompleteValue As Integer = -1
        Friend PriorityValue As MmTaskPriority = MmTaskPriority.mmTaskPriorityNone
        Friend ResourcesValue As String = String.Empty
        Friend StartDateValue As Date = NoDate
        Friend DueDateValue As Date = NoDate

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return CompleteValue = -1 AndAlso PriorityValue = MmTaskPriority.mmTaskPriorityNone AndAlso ResourcesValue.Length = 0 AndAlso StartDateValue = NoDate AndAlso DueDateValue = NoDate
            End Get
        End Property

        Friend Sub p_Clear()
            CompleteValue = -1
            PriorityValue = MmTaskPriority.mmTaskPriorityNone
            ResourcesValue = String.Empty
            StartDateValue = NoDate
            DueDateValue = NoDate
        End Sub

        Public Property Complete As Integer
            Get
                Return CompleteValue
            End Get
            Set(ByVal value As Integer)
                m__Topic.p_Modify(Sub() CompleteValue = value)
            End Set
        End Property

        Public Property Priority As MmTaskPriority
            Get
                Return PriorityValue
            End Get
            Set(ByVal value As MmTaskPriority)
                m__Topic.p_Modify(Sub() PriorityValue = value)
            End Set
        End Property

        Public Property Resources As String
            Get
                Return ResourcesValue
            End Get
            Set(ByVal value As String)
                m__Topic.p_Modify(Sub() ResourcesValue = If(value, String.Empty))
            End Set
        End Property

        Public Property StartDate As Date
            Get
                Return StartDateValue
            End Get
            Set(ByVal value As Date)
                m__Topic.p_Modify(Sub() StartDateValue = value)
            End Set
        End Property

        Public Property DueDate As Date
            Get
                Return DueDateValue
            End Get
            Set(ByVal value As Date)
                m__Topic.p_Modify(Sub() DueDateValue = value)
            End Set
        End Property

        Public ReadOnly Property HasStartDate As Boolean
            Get
                Return StartDateValue <> NoDate
            End Get
        End Property

        Public ReadOnly Property HasDueDate As Boolean
            Get
                Return DueDateValue <> NoDate
            End Get
        End Property

        Public ReadOnly Property CompleteReadOnly As Boolean
            Get
                Return Not m__Topic.Document.IsEditable
            End Get
        End Property

        Public ReadOnly Property PriorityReadOnly As Boolean
            Get
                Return Not m__Topic.Document.IsEditable
            End Get
        End Property

        Public ReadOnly Property StartDateReadOnly As Boolean
            Get
                Return Not m__Topic.Document.IsEditable
            End Get
        End Property

        Public ReadOnly Property DueDateReadOnly As Boolean
            Get
                Return Not m__Topic.Document.IsEditable
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The icons on a topic: stock icons (by MmStockIcon, kept as their URN) and custom icons (by
    ''' signature, see MapMarkerGroup.AddCustomIconMarker).
    ''' </summary>
    Public Class Icons
        Implements IEnumerable

        Private ReadOnly m__Topic As Topic

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Private Function f_FindStock(ByVal StockIcon As MmStockIcon) As Icon
            Dim s_Urn As String = MapXml.f_StockIconToUrn(StockIcon)
            For Each o_Icon As Icon In m__Topic.IconList
                If o_Icon.Type = MmIconType.mmIconTypeStock AndAlso o_Icon.Urn = s_Urn Then Return o_Icon
            Next
            Return Nothing
        End Function

        Private Function f_FindCustom(ByVal Signature As String) As Icon
            For Each o_Icon As Icon In m__Topic.IconList
                If o_Icon.Type = MmIconType.mmIconTypeCustom AndAlso o_Icon.CustomIconSignature = Signature Then Return o_Icon
            Next
            Return Nothing
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return m__Topic.IconList.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of Icon)(m__Topic.IconList).GetEnumerator()
        End Function

        ''' <summary>
        ''' Adds a stock icon; with Unique an icon already on the topic is not added twice.
        ''' </summary>
        Public Function AddStockIcon(ByVal StockIcon As MmStockIcon, Optional ByVal Unique As Boolean = False) As Object
            Dim o_Icon As Icon = f_FindStock(StockIcon)
            If o_Icon Is Nothing OrElse Not Unique Then
                o_Icon = Icon.f_Stock(MapXml.f_StockIconToUrn(StockIcon))
                m__Topic.p_Modify(Sub() m__Topic.IconList.Add(o_Icon))
            End If
            Return o_Icon
        End Function

        ''' <summary>
        ''' Adds the custom icon with this signature; with Unique an icon already on the topic is not
        ''' added twice.
        ''' </summary>
        Public Function AddCustomIconFromMap(ByVal Signature As String, Optional ByVal Unique As Boolean = False) As Object
            Dim o_Icon As Icon = f_FindCustom(Signature)
            If o_Icon Is Nothing OrElse Not Unique Then
                o_Icon = Icon.f_Custom(Signature, m__Topic.Document.MapMarkerGroups.f_CustomIconName(Signature))
                m__Topic.p_Modify(Sub() m__Topic.IconList.Add(o_Icon))
            End If
            Return o_Icon
        End Function

        Public Function ContainsStockIcon(ByVal StockIcon As MmStockIcon) As Boolean
            Return f_FindStock(StockIcon) IsNot Nothing
        End Function

        Public Function HasStockIcon(ByVal StockIcon As MmStockIcon) As Boolean
            Return f_FindStock(StockIcon) IsNot Nothing
        End Function

        Public Function ContainsCustomIcon(ByVal Signature As String) As Boolean
            Return f_FindCustom(Signature) IsNot Nothing
        End Function

        Public Function HasCustomIcon(ByVal Signature As String) As Boolean
            Return f_FindCustom(Signature) IsNot Nothing
        End Function

        Public Sub RemoveStockIcon(ByVal StockIcon As MmStockIcon)
            If f_FindStock(StockIcon) IsNot Nothing Then
                Dim s_Urn As String = MapXml.f_StockIconToUrn(StockIcon)
                m__Topic.p_Modify(Sub() m__Topic.IconList.RemoveAll(Function(o_Icon) o_Icon.Type = MmIconType.mmIconTypeStock AndAlso o_Icon.Urn = s_Urn))
            End If
        End Sub

        Public Sub RemoveCustomIcon(ByVal Signature As String)
            If f_FindCustom(Signature) IsNot Nothing Then
                m__Topic.p_Modify(Sub() m__Topic.IconList.RemoveAll(Function(o_Icon) o_Icon.Type = MmIconType.mmIconTypeCustom AndAlso o_Icon.CustomIconSignature = Signature))
            End If
        End Sub

    End Class

    ''' <summary>
    ''' The text labels on a topic.
    ''' </summary>
    Public Class TextLabels
        Implements IEnumerable

        Private ReadOnly m__Topic As Topic

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m__Topic.TextLabelList.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim l_Labels As New List(Of TextLabel)
            For Each s_Label As String In m__Topic.TextLabelList
                l_Labels.Add(New TextLabel(m__Topic, s_Label))
            Next
            Return l_Labels.GetEnumerator()
        End Function

        ''' <summary>
        ''' Adds a label; with Unique a label already on the topic is not added twice.
        ''' </summary>
        Public Function AddTextLabel(ByVal Label As String, Optional ByVal Unique As Boolean = False) As Object
            If Not (Unique AndAlso ContainsTextLabel(Label)) Then
                m__Topic.p_Modify(Sub() m__Topic.TextLabelList.Add(Label))
            End If
            Return New TextLabel(m__Topic, Label)
        End Function

        Public Function ContainsTextLabel(ByVal Label As String) As Boolean
            Return m__Topic.TextLabelList.Contains(Label)
        End Function

        Public Sub RemoveTextLabel(ByVal Label As String)
            If ContainsTextLabel(Label) Then m__Topic.p_Modify(Sub() m__Topic.TextLabelList.RemoveAll(Function(s) s = Label))
        End Sub

    End Class

    ''' <summary>
    ''' One text label on a topic.
    ''' </summary>
    Public Class TextLabel

        Private ReadOnly m__Topic As Topic
        Private ReadOnly s__Name As String

        Friend Sub New(ByVal m_Topic As Topic, ByVal s_Name As String)
            m__Topic = m_Topic
            s__Name = s_Name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return s__Name
            End Get
        End Property

        Public Sub Delete()
            If m__Topic.TextLabelList.Contains(s__Name) Then m__Topic.p_Modify(Sub() m__Topic.TextLabelList.Remove(s__Name))
        End Sub

    End Class

    ''' <summary>
    ''' The notes of a topic, as plain text and as XHTML.
    ''' </summary>
    Public Class Notes

        Private ReadOnly m__Topic As Topic
        Friend PlainValue As String = String.Empty
        Friend XhtmlValue As String = String.Empty
        Friend ReadOnlyValue As Boolean = False

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Friend Sub p_Clear()
            PlainValue = String.Empty
            XhtmlValue = String.Empty
            ReadOnlyValue = False
        End Sub

        Public Property Text As String
            Get
                Return PlainValue
            End Get
            Set(ByVal value As String)
                m__Topic.p_Modify(Sub()
                                      PlainValue = If(value, String.Empty)
                                      XhtmlValue = String.Empty
                                  End Sub)
            End Set
        End Property

        ''' <summary>
        ''' Setting XHTML also sets the plain text: tags dropped, paragraph and line breaks as CR LF,
        ''' entities decoded. Notes set as plain text read back as one XHTML paragraph per line.
        ''' </summary>
        Public Property TextXHTML As String
            Get
                If XhtmlValue.Length > 0 OrElse PlainValue.Length = 0 Then Return XhtmlValue
                Dim o_Text As New System.Text.StringBuilder
                For Each s_Line As String In PlainValue.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
                    o_Text.Append("<p>").Append(System.Net.WebUtility.HtmlEncode(s_Line)).Append("</p>")
                Next
                Return "<html xmlns=""http://www.w3.org/1999/xhtml""><body>" & o_Text.ToString & "</body></html>"
            End Get
            Set(ByVal value As String)
                m__Topic.p_Modify(Sub()
                                      XhtmlValue = If(value, String.Empty)
                                      PlainValue = f_XhtmlToPlain(XhtmlValue)
                                  End Sub)
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return ReadOnlyValue
            End Get
            Set(ByVal value As Boolean)
                m__Topic.p_Modify(Sub() ReadOnlyValue = value)
            End Set
        End Property

        ''' <summary>
        ''' Edits take effect when made, so there is nothing left to commit.
        ''' </summary>
        Public Sub Commit()
        End Sub

        Friend Shared Function f_XhtmlToPlain(ByVal s_Xhtml As String) As String
            Dim s_Text As String = Regex.Replace(s_Xhtml, "<br\s*/?>|</p>|</div>|</li>", vbCrLf, RegexOptions.IgnoreCase)
            s_Text = Regex.Replace(s_Text, "<[^>]*>", String.Empty)
            Return System.Net.WebUtility.HtmlDecode(s_Text).TrimEnd(CChar(vbCr), CChar(vbLf))
        End Function

    End Class

    ''' <summary>
    ''' One hyperlink of a topic.
    ''' </summary>
    Public Class Hyperlink

        Private ReadOnly s__Address As String

        Friend Sub New(ByVal s_Address As String)
            s__Address = s_Address
        End Sub

        Public ReadOnly Property Address As String
            Get
                Return s__Address
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The hyperlinks of a topic.
    ''' </summary>
    Public Class Hyperlinks

        Private ReadOnly m__Topic As Topic

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m__Topic.HyperlinkList.Count
            End Get
        End Property

        Public Function AddHyperlink(ByVal Address As String) As Object
            m__Topic.p_Modify(Sub() m__Topic.HyperlinkList.Add(Address))
            Return New Hyperlink(Address)
        End Function

    End Class

    ''' <summary>
    ''' The fill or text colour of a topic as an AARRGGBB Integer, always opaque (alpha FF) as the
    ''' host gives it; automatic until a value is set.
    ''' </summary>
    Public Class TopicColor

        Private ReadOnly m__Topic As Topic
        Private ReadOnly i__AutomaticValue As Integer
        Friend ValueValue As Integer
        Friend IsAutomatic As Boolean = True

        Friend Sub New(ByVal m_Topic As Topic, ByVal i_AutomaticValue As Integer)
            m__Topic = m_Topic
            i__AutomaticValue = i_AutomaticValue
            ValueValue = i_AutomaticValue
        End Sub

        Public Property Value As Integer
            Get
                Return ValueValue Or &HFF000000
            End Get
            Set(ByVal value As Integer)
                m__Topic.p_Modify(Sub()
                                      ValueValue = value
                                      IsAutomatic = False
                                  End Sub)
            End Set
        End Property

        Public Sub SetAutomatic()
            m__Topic.p_Modify(Sub()
                                  ValueValue = i__AutomaticValue
                                  IsAutomatic = True
                              End Sub)
        End Sub

    End Class

    ''' <summary>
    ''' The business type attached to a topic, by URI (empty when none).
    ''' </summary>
    Public Class BusinessTopic

        Private ReadOnly m__Topic As Topic

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Public Property BusinessTypeUri As String
            Get
                Return m__Topic.BusinessTypeUriValue
            End Get
            Set(ByVal value As String)
                m__Topic.p_Modify(Sub() m__Topic.BusinessTypeUriValue = If(value, String.Empty))
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The business data shown on a topic: its custom property values and how they are shown.
    ''' </summary>
    Public Class DataContainer

        Private ReadOnly m__Topic As Topic
        Private ReadOnly o__CustomProperties As CustomProperties
        Friend VisibleValue As Boolean = True
        Friend ResizableValue As Boolean = True

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
            o__CustomProperties = New CustomProperties(m_Topic)
        End Sub

        Friend Sub p_Clear()
            VisibleValue = True
            ResizableValue = True
            o__CustomProperties.p_Clear()
        End Sub

        Public ReadOnly Property CustomProperties As CustomProperties
            Get
                Return o__CustomProperties
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return VisibleValue
            End Get
            Set(ByVal value As Boolean)
                m__Topic.p_Modify(Sub() VisibleValue = value)
            End Set
        End Property

        Public Property Resizable As Boolean
            Get
                Return ResizableValue
            End Get
            Set(ByVal value As Boolean)
                m__Topic.p_Modify(Sub() ResizableValue = value)
            End Set
        End Property

        ''' <summary>
        ''' Detaches the business data: the business type and all property values go.
        ''' </summary>
        Public Sub RemoveDataContainer()
            m__Topic.p_Modify(Sub()
                                  m__Topic.BusinessTypeUriValue = String.Empty
                                  p_Clear()
                              End Sub)
        End Sub

    End Class

    ''' <summary>
    ''' Custom property values of a topic, by property URI.
    ''' </summary>
    Public Class CustomProperties

        Private ReadOnly m__Topic As Topic
        Friend ReadOnly Values As New Dictionary(Of String, Object)
        Friend ViewModeValue As MmCustomPropertiesViewMode = MmCustomPropertiesViewMode.mmCustomPropertiesViewModeNone

        Friend Sub New(ByVal m_Topic As Topic)
            m__Topic = m_Topic
        End Sub

        Friend Sub p_Clear()
            Values.Clear()
            ViewModeValue = MmCustomPropertiesViewMode.mmCustomPropertiesViewModeNone
        End Sub

        Public Property CustomPropertiesViewMode As MmCustomPropertiesViewMode
            Get
                Return ViewModeValue
            End Get
            Set(ByVal value As MmCustomPropertiesViewMode)
                m__Topic.p_Modify(Sub() ViewModeValue = value)
            End Set
        End Property

        ''' <summary>
        ''' The value set for this URI; empty when none is set on a topic with a business type,
        ''' throws when none is set on a topic without one.
        ''' </summary>
        Public Function GetCustomPropertyValue(ByVal Uri As String) As Object
            If Not Values.ContainsKey(Uri) AndAlso m__Topic.BusinessTypeUriValue.Length > 0 Then Return String.Empty
            If Not Values.ContainsKey(Uri) Then Throw New ArgumentException("No custom property value for " & Uri)
            Return Values(Uri)
        End Function

        Public Sub SetCustomPropertyValue(ByVal Uri As String, ByVal Value As Object)
            m__Topic.p_Modify(Sub() Values(Uri) = Value)
        End Sub

    End Class

End Namespace
