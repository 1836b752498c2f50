' Stand-in for the mind-mapping host's interop library: the map's marker groups (icon and
' text-label groups kept in the map file, and the host's built-in Resource, Priority and
' PercentageComplete groups) and the Icon object.

Namespace Mindjet.MindManager.Interop

    ''' <summary>
    ''' An icon: a stock icon (known by its URN, urn:mindjet:Name) or a custom icon (known by its
    ''' signature).
    ''' </summary>
    Public Class Icon

        Private ReadOnly e__Type As MmIconType
        Private ReadOnly s__Signature As String
        Private ReadOnly s__Name As String
        Friend ReadOnly Urn As String
        Friend ImageType As String = String.Empty
        Friend ImageData As String = String.Empty

        Private Sub New(ByVal e_Type As MmIconType, ByVal s_Urn As String, ByVal s_Signature As String, ByVal s_Name As String)
            e__Type = e_Type
            Urn = s_Urn
            s__Signature = s_Signature
            s__Name = s_Name
        End Sub

        ''' <summary>
        ''' A stock icon; its name is the URN without the urn:mindjet: prefix.
        ''' </summary>
        Friend Shared Function f_Stock(ByVal s_Urn As String) As Icon
            Return New Icon(MmIconType.mmIconTypeStock, s_Urn, String.Empty, MapXml.f_UrnName(s_Urn))
        End Function

        ''' <summary>
        ''' A host icon with its own name, such as the priority and progress icons.
        ''' </summary>
        Friend Shared Function f_Named(ByVal s_Urn As String, ByVal s_Name As String) As Icon
            Return New Icon(MmIconType.mmIconTypeStock, s_Urn, String.Empty, s_Name)
        End Function

        Friend Shared Function f_Custom(ByVal s_Signature As String, ByVal s_Name As String) As Icon
            Return New Icon(MmIconType.mmIconTypeCustom, String.Empty, s_Signature, s_Name)
        End Function

        Public ReadOnly Property Type As MmIconType
            Get
                Return e__Type
            End Get
        End Property

        ''' <summary>
        ''' The MmStockIcon member whose name ends in this icon's URN name; mmStockIconUnknown for
        ''' custom icons and for URNs without a member.
        ''' </summary>
        Public ReadOnly Property StockIcon As MmStockIcon
            Get
                If e__Type <> MmIconType.mmIconTypeStock Then Return MmStockIcon.mmStockIconUnknown
                Return MapXml.f_UrnToStockIcon(Urn)
            End Get
        End Property

        Public ReadOnly Property CustomIconSignature As String
            Get
                Return s__Signature
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return s__Name
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The marker groups of a map.
    ''' </summary>
    Public Class MapMarkerGroups
        Implements IEnumerable

        Friend ReadOnly Document As Document
        Friend ReadOnly Groups As New List(Of MapMarkerGroup)
        Private m__PriorityGroup As MapMarkerGroup = Nothing
        Private m__PercentageGroup As MapMarkerGroup = Nothing
        Private m__ResourceGroup As MapMarkerGroup = Nothing

        Friend Sub New(ByVal m_Document As Document)
            Document = m_Document
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Groups.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As MapMarkerGroup
            Get
                Return Groups(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of MapMarkerGroup)(Groups).GetEnumerator()
        End Function

        Public Function AddIconMarkerGroup(ByVal Name As String) As MapMarkerGroup
            Dim m_Group As New MapMarkerGroup(Me, Name, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon)
            Groups.Add(m_Group)
            Return m_Group
        End Function

        Public Function AddTextLabelMarkerGroup(ByVal Name As String) As MapMarkerGroup
            Dim m_Group As New MapMarkerGroup(Me, Name, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel)
            Groups.Add(m_Group)
            Return m_Group
        End Function

        ''' <summary>
        ''' The host's built-in groups. Priority: nine markers "Priority 1".."Priority 9" whose
        ''' Icon.Name is TaskPriorityIcon_1..TaskPriorityIcon_9. PercentageComplete: markers "0%",
        ''' "25%", "50%", "75%", "100%" whose Icon.Name is TaskCompleteIcon_n with n = percent * 8 /
        ''' 100 (TaskCompleteIcon_0, _2, _4, _6, _8). Resource: one marker per resource named in any
        ''' topic's task resources (comma-separated), in order of first use; once listed a resource
        ''' stays in the group.
        ''' </summary>
        Public Function GetMandatoryMarkerGroup(ByVal GroupType As MmMapMarkerGroupType) As MapMarkerGroup
            Select Case GroupType
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypePriority
                    If m__PriorityGroup Is Nothing Then
                        m__PriorityGroup = New MapMarkerGroup(Me, "Priority", GroupType)
                        For i_Priority As Integer = 1 To 9
                            m__PriorityGroup.p_AddMarker("Priority " & i_Priority.ToString, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, Icon.f_Named("urn:mindjet:Prio" & i_Priority.ToString, "TaskPriorityIcon_" & i_Priority.ToString))
                        Next
                    End If
                    Return m__PriorityGroup
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypePercentageComplete
                    If m__PercentageGroup Is Nothing Then
                        m__PercentageGroup = New MapMarkerGroup(Me, "Progress", GroupType)
                        For i_Percent As Integer = 0 To 100 Step 25
                            m__PercentageGroup.p_AddMarker(i_Percent.ToString & "%", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, Icon.f_Named("urn:mindjet:Percentage" & i_Percent.ToString, "TaskCompleteIcon_" & (i_Percent * 8 \ 100).ToString))
                        Next
                    End If
                    Return m__PercentageGroup
                Case MmMapMarkerGroupType.mmMapMarkerGroupTypeResource
                    If m__ResourceGroup Is Nothing Then m__ResourceGroup = New MapMarkerGroup(Me, "Resources", GroupType)
                    For Each m_Topic As Topic In Document.f_AllTopics()
                        For Each s_Resource As String In m_Topic.TaskValue.ResourcesValue.Split(","c)
                            s_Resource = s_Resource.Trim
                            If s_Resource.Length > 0 AndAlso Not m__ResourceGroup.f_HasLabel(s_Resource) Then
                                m__ResourceGroup.p_AddMarker(s_Resource, MmMapMarkerGroupType.mmMapMarkerGroupTypeResource, Icon.f_Named(String.Empty, String.Empty))
                            End If
                        Next
                    Next
                    Return m__ResourceGroup
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' The name of the custom icon marker with this signature, or an empty string.
        ''' </summary>
        Friend Function f_CustomIconName(ByVal s_Signature As String) As String
            For Each m_Group As MapMarkerGroup In Groups
                For Each m_Marker As MapMarker In m_Group.Markers
                    If m_Marker.Icon IsNot Nothing AndAlso m_Marker.Icon.Type = MmIconType.mmIconTypeCustom AndAlso m_Marker.Icon.CustomIconSignature = s_Signature Then Return m_Marker.Icon.Name
                Next
            Next
            Return String.Empty
        End Function

    End Class

    ''' <summary>
    ''' One marker group: icon markers or text-label markers under a name.
    ''' </summary>
    Public Class MapMarkerGroup
        Implements IEnumerable

        Private ReadOnly m__Groups As MapMarkerGroups
        Private ReadOnly e__Type As MmMapMarkerGroupType
        Friend ReadOnly Markers As New List(Of MapMarker)
        Friend NameValue As String
        Friend MutuallyExclusiveValue As Boolean = False

        Friend Sub New(ByVal m_Groups As MapMarkerGroups, ByVal s_Name As String, ByVal e_Type As MmMapMarkerGroupType)
            m__Groups = m_Groups
            NameValue = s_Name
            e__Type = e_Type
        End Sub

        Friend Function p_AddMarker(ByVal s_Label As String, ByVal e_Type As MmMapMarkerGroupType, ByVal o_Icon As Icon) As MapMarker
            Dim m_Marker As New MapMarker(Me, s_Label, e_Type, o_Icon)
            Markers.Add(m_Marker)
            Return m_Marker
        End Function

        Friend Function f_HasLabel(ByVal s_Label As String) As Boolean
            For Each m_Marker As MapMarker In Markers
                If m_Marker.Label = s_Label Then Return True
            Next
            Return False
        End Function

        Public Property Name As String
            Get
                Return NameValue
            End Get
            Set(ByVal value As String)
                NameValue = value
            End Set
        End Property

        ''' <summary>
        ''' An icon group whose markers exclude each other reports itself as a single-icon group.
        ''' </summary>
        Public ReadOnly Property Type As MmMapMarkerGroupType
            Get
                If e__Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon AndAlso MutuallyExclusiveValue Then Return MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon
                Return e__Type
            End Get
        End Property

        Friend ReadOnly Property BaseType As MmMapMarkerGroupType
            Get
                Return e__Type
            End Get
        End Property

        Public Property MutuallyExclusive As Boolean
            Get
                Return MutuallyExclusiveValue
            End Get
            Set(ByVal value As Boolean)
                MutuallyExclusiveValue = value
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Markers.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As MapMarker
            Get
                Return Markers(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of MapMarker)(Markers).GetEnumerator()
        End Function

        Public Function AddStockIconMarker(ByVal Label As String, ByVal StockIcon As MmStockIcon) As MapMarker
            Return p_AddMarker(Label, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, Icon.f_Stock(MapXml.f_StockIconToUrn(StockIcon)))
        End Function

        ''' <summary>
        ''' Adds a custom icon marker from an image file. The icon's signature is the lower-case hex
        ''' MD5 hash of the file's bytes (what `md5sum file` prints); its name is the file name
        ''' without extension. The image itself is kept in the map.
        ''' </summary>
        Public Function AddCustomIconMarker(ByVal Label As String, ByVal Signature As String) As MapMarker
            Dim a_Bytes As Byte() = System.IO.File.ReadAllBytes(Signature)
            Dim o_Icon As Icon = Icon.f_Custom(MapXml.f_IconSignature(a_Bytes), System.IO.Path.GetFileNameWithoutExtension(Signature))
            o_Icon.ImageType = MapXml.f_ImageType(Signature)
            o_Icon.ImageData = Convert.ToBase64String(a_Bytes)
            Return p_AddMarker(Label, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, o_Icon)
        End Function

        Public Function AddTextLabelMarker(ByVal Label As String) As MapMarker
            Return p_AddMarker(Label, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel, Nothing)
        End Function

    End Class

    ''' <summary>
    ''' One marker of a group.
    ''' </summary>
    Public Class MapMarker

        Private ReadOnly m__Group As MapMarkerGroup
        Private ReadOnly e__Type As MmMapMarkerGroupType
        Private ReadOnly o__Icon As Icon
        Friend LabelValue As String

        Friend Sub New(ByVal m_Group As MapMarkerGroup, ByVal s_Label As String, ByVal e_Type As MmMapMarkerGroupType, ByVal o_Icon As Icon)
            m__Group = m_Group
            LabelValue = s_Label
            e__Type = e_Type
            o__Icon = o_Icon
        End Sub

        Public Property Label As String
            Get
                Return LabelValue
            End Get
            Set(ByVal value As String)
                LabelValue = value
            End Set
        End Property

        ''' <summary>
        ''' mmMapMarkerGroupTypeIcon for icon markers, mmMapMarkerGroupTypeTextLabel for text-label
        ''' markers, mmMapMarkerGroupTypeResource for resource markers.
        ''' </summary>
        Public ReadOnly Property Type As MmMapMarkerGroupType
            Get
                Return e__Type
            End Get
        End Property

        ''' <summary>
        ''' The marker's icon; Nothing for a text-label marker.
        ''' </summary>
        Public ReadOnly Property Icon As Icon
            Get
                Return o__Icon
            End Get
        End Property

        Public Sub Delete()
            m__Group.Markers.Remove(Me)
        End Sub

    End Class

End Namespace
