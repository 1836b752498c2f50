' Stand-in for the mind-mapping host's interop library: topics and the topic collections of a map.
' Every change made through these members raises the host's object events (added, deleted,
' modified) through the owning Document.

Namespace Mindjet.MindManager.Interop

    ''' <summary>
    ''' Any object of a map that events and the selection hand out.
    ''' </summary>
    Public MustInherit Class DocumentObject

        Friend ReadOnly DocumentValue As Document

        Protected Sub New(ByVal m_Document As Document)
            DocumentValue = m_Document
        End Sub

        Public MustOverride ReadOnly Property Type As MmDocumentObjectType

        Public ReadOnly Property Document As Document
            Get
                Return DocumentValue
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A relationship line between topics. Relationships read from a map file are kept as XML by
    ''' the Document; no topic hangs off one in this model.
    ''' </summary>
    Public Class Relationship
        Inherits DocumentObject

        Friend Sub New(ByVal m_Document As Document)
            MyBase.New(m_Document)
        End Sub

        Public Overrides ReadOnly Property Type As MmDocumentObjectType
            Get
                Return MmDocumentObjectType.mmDocumentObjectTypeRelationship
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A boundary drawn around a topic's branch; no boundaries are modelled.
    ''' </summary>
    Public Class Boundary
        Inherits DocumentObject

        Private ReadOnly m__Topic As Topic

        Friend Sub New(ByVal m_Topic As Topic)
            MyBase.New(m_Topic.Document)
            m__Topic = m_Topic
        End Sub

        Public Overrides ReadOnly Property Type As MmDocumentObjectType
            Get
                Return MmDocumentObjectType.mmDocumentObjectTypeBoundary
            End Get
        End Property

        Public ReadOnly Property Topic As Topic
            Get
                Return m__Topic
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One topic of a map.
    ''' </summary>
    Public Class Topic
        Inherits DocumentObject

        Friend Enum TopicKind
            tk_Central
            tk_Sub
            tk_Floating
            tk_Callout
        End Enum

        Friend Kind As TopicKind
        Friend Parent As Topic
        Friend ReadOnly SubList As New List(Of Topic)
        Friend ReadOnly FloatingList As New List(Of Topic)
        Friend ReadOnly CalloutList As New List(Of Topic)

        Friend GuidValue As System.Guid
        Friend TextValue As String = String.Empty
        Friend IsDefaultText As Boolean = False
        Friend IsValidValue As Boolean = True
        Friend CollapsedValue As Boolean = False
        Friend FilteredValue As Boolean = False
        Friend BusinessTypeUriValue As String = String.Empty

        Friend ReadOnly TaskValue As Task
        Friend ReadOnly IconList As New List(Of Icon)
        Friend ReadOnly TextLabelList As New List(Of String)
        Friend ReadOnly HyperlinkList As New List(Of String)
        Friend ReadOnly NotesValue As Notes
        Friend ReadOnly FillColorValue As TopicColor
        Friend ReadOnly TextColorValue As TopicColor
        Friend ReadOnly AttributeStore As New AttributeStore
        Friend ReadOnly DataContainerValue As DataContainer

        Friend Sub New(ByVal m_Document As Document, ByVal e_Kind As TopicKind, ByVal m_Parent As Topic)
            MyBase.New(m_Document)
            Kind = e_Kind
            Parent = m_Parent
            GuidValue = System.Guid.NewGuid()
            TaskValue = New Task(Me)
            NotesValue = New Notes(Me)
            FillColorValue = New TopicColor(Me, &HFFFFFF)
            TextColorValue = New TopicColor(Me, &H0)
            DataContainerValue = New DataContainer(Me)
        End Sub

#Region "Model helpers"

        ''' <summary>
        ''' Raises ObjectModified before and after running the change.
        ''' </summary>
        Friend Sub p_Modify(ByVal p_Change As Action)
            DocumentValue.p_RaiseHostEvent(MmEventFlag.mmEventFlagObjectModified, MmEventTime.mmEventTimeBefore, Me)
            p_Change()
            DocumentValue.p_RaiseHostEvent(MmEventFlag.mmEventFlagObjectModified, MmEventTime.mmEventTimeAfter, Me)
        End Sub

        Friend Sub p_SetDefaultText(ByVal s_Text As String)
            TextValue = s_Text
            IsDefaultText = True
        End Sub

        ''' <summary>
        ''' This topic and all topics below it, depth first.
        ''' </summary>
        Friend Sub p_CollectTree(ByVal l_Topics As List(Of Topic))
            l_Topics.Add(Me)
            For Each m_Topic As Topic In SubList
                m_Topic.p_CollectTree(l_Topics)
            Next
            For Each m_Topic As Topic In FloatingList
                m_Topic.p_CollectTree(l_Topics)
            Next
            For Each m_Topic As Topic In CalloutList
                m_Topic.p_CollectTree(l_Topics)
            Next
        End Sub

        Friend Sub p_Invalidate()
            Dim l_Topics As New List(Of Topic)
            p_CollectTree(l_Topics)
            For Each m_Topic As Topic In l_Topics
                m_Topic.IsValidValue = False
                DocumentValue.Selection.p_Unselect(m_Topic)
            Next
        End Sub

        Friend Function f_ListOf(ByVal e_Kind As TopicKind) As List(Of Topic)
            Select Case e_Kind
                Case TopicKind.tk_Floating
                    Return FloatingList
                Case TopicKind.tk_Callout
                    Return CalloutList
                Case Else
                    Return SubList
            End Select
        End Function

        ''' <summary>
        ''' Adds a child of the given kind; an empty text gives the host's placeholder text.
        ''' </summary>
        Friend Function f_AddChild(ByVal s_Text As String, ByVal e_Kind As TopicKind) As Topic
            Dim m_Topic As New Topic(DocumentValue, e_Kind, Me)
            If String.IsNullOrEmpty(s_Text) Then
                Select Case e_Kind
                    Case TopicKind.tk_Floating
                        m_Topic.p_SetDefaultText("Floating Topic")
                    Case TopicKind.tk_Callout
                        m_Topic.p_SetDefaultText("Callout")
                    Case Else
                        m_Topic.p_SetDefaultText(If(Kind = TopicKind.tk_Central, "Main Topic", "Subtopic"))
                End Select
            Else
                m_Topic.TextValue = s_Text
            End If
            f_ListOf(e_Kind).Add(m_Topic)
            DocumentValue.p_RaiseHostEvent(MmEventFlag.mmEventFlagObjectAdded, MmEventTime.mmEventTimeAfter, m_Topic)
            Return m_Topic
        End Function

        ''' <summary>
        ''' Inserts the central topic of a map part file (same format as a map) and its branch as a
        ''' new child. The inserted topics get fresh ids, so a part can be inserted many times.
        ''' </summary>
        Friend Function f_InsertMapPart(ByVal s_File As String, ByVal e_Kind As TopicKind) As Topic
            Dim o_Xml As New System.Xml.XmlDocument
            o_Xml.LoadXml(MapXml.f_ReadMapFile(s_File))
            Dim o_Element As System.Xml.XmlElement = MapXml.f_CentralTopicElement(o_Xml.DocumentElement)
            Dim m_Topic As New Topic(DocumentValue, e_Kind, Me)
            DocumentValue.p_SuspendEvents()
            Try
                If o_Element IsNot Nothing Then MapXml.p_ReadTopic(m_Topic, o_Element, True)
            Finally
                DocumentValue.p_ResumeEvents()
            End Try
            f_ListOf(e_Kind).Add(m_Topic)
            DocumentValue.p_RaiseHostEvent(MmEventFlag.mmEventFlagObjectAdded, MmEventTime.mmEventTimeAfter, m_Topic)
            Return m_Topic
        End Function

        Private Function f_Depth() As Integer
            Dim i_Depth As Integer = 0
            Dim m_Topic As Topic = Parent
            While m_Topic IsNot Nothing
                i_Depth += 1
                m_Topic = m_Topic.Parent
            End While
            Return i_Depth
        End Function

        Private Sub p_ShowLevels(ByVal i_Levels As Integer)
            CollapsedValue = (i_Levels <= 0) AndAlso SubList.Count > 0
            For Each m_Topic As Topic In SubList
                m_Topic.p_ShowLevels(i_Levels - 1)
            Next
        End Sub

#End Region

        Public Overrides ReadOnly Property Type As MmDocumentObjectType
            Get
                Return MmDocumentObjectType.mmDocumentObjectTypeTopic
            End Get
        End Property

        ''' <summary>
        ''' The attribute bag of this topic for one namespace (also the default member).
        ''' </summary>
        Default Public ReadOnly Property Attributes(ByVal AttributesNamespace As String) As Attributes
            Get
                Return New Attributes(AttributeStore, AttributesNamespace, Me)
            End Get
        End Property

        Public Function HasAttributesNamespace(ByVal AttributesNamespace As String) As Boolean
            Return AttributeStore.HasNamespace(AttributesNamespace)
        End Function

        Public Property Text As String
            Get
                Return TextValue
            End Get
            Set(ByVal value As String)
                p_Modify(Sub()
                             TextValue = If(value, String.Empty)
                             IsDefaultText = False
                         End Sub)
            End Set
        End Property

        Public ReadOnly Property IsDefaultTopicText As Boolean
            Get
                Return IsDefaultText
            End Get
        End Property

        ''' <summary>
        ''' The topic id: Base64 of the 16 bytes of its Guid, as written in the map's OId.
        ''' </summary>
        Public ReadOnly Property Guid As String
            Get
                Return Convert.ToBase64String(GuidValue.ToByteArray())
            End Get
        End Property

        Public Function AddSubTopic(ByVal Text As String) As Topic
            Return f_AddChild(Text, TopicKind.tk_Sub)
        End Function

        Public ReadOnly Property SubTopics(Optional ByVal Visible As Boolean = False) As Topics
            Get
                Return New Topics(Me, SubList, TopicKind.tk_Sub)
            End Get
        End Property

        Public ReadOnly Property AllSubTopics As Topics
            Get
                Return New Topics(Me, SubList, TopicKind.tk_Sub)
            End Get
        End Property

        Public ReadOnly Property CalloutTopics(Optional ByVal Visible As Boolean = False) As Topics
            Get
                Return New Topics(Me, CalloutList, TopicKind.tk_Callout)
            End Get
        End Property

        Public ReadOnly Property ParentTopic As Topic
            Get
                Return Parent
            End Get
        End Property

        Public ReadOnly Property ParentBoundary As Boundary
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ParentRelationship As Relationship
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property IsCentralTopic As Boolean
            Get
                Return Kind = TopicKind.tk_Central
            End Get
        End Property

        Public ReadOnly Property IsVisibleCentralTopic As Boolean
            Get
                Return DocumentValue.VisibleCentralTopic Is Me
            End Get
        End Property

        Public ReadOnly Property IsMainTopic As Boolean
            Get
                Return Kind = TopicKind.tk_Sub AndAlso Parent IsNot Nothing AndAlso Parent.Kind = TopicKind.tk_Central
            End Get
        End Property

        Public ReadOnly Property IsFloatingTopic As Boolean
            Get
                Return Kind = TopicKind.tk_Floating
            End Get
        End Property

        Public ReadOnly Property IsCalloutTopic As Boolean
            Get
                Return Kind = TopicKind.tk_Callout
            End Get
        End Property

        Public ReadOnly Property IsSummaryTopic As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsFlowchart As Boolean
            Get
                Return DocumentValue.IsFlowchart
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return IsValidValue
            End Get
        End Property

        ''' <summary>
        ''' Removes the topic and its branch from the map.
        ''' </summary>
        Public Sub Delete()
            DocumentValue.p_RaiseHostEvent(MmEventFlag.mmEventFlagObjectDeleted, MmEventTime.mmEventTimeBefore, Me)
            If Parent IsNot Nothing Then Parent.f_ListOf(Kind).Remove(Me)
            p_Invalidate()
        End Sub

        Public Sub SelectOnly()
            DocumentValue.Selection.p_SelectOnly(Me)
        End Sub

        ''' <summary>
        ''' Brings the topic into view: its collapsed ancestors are expanded.
        ''' </summary>
        Public Sub SnapIntoView()
            Dim m_Topic As Topic = Parent
            While m_Topic IsNot Nothing
                m_Topic.CollapsedValue = False
                m_Topic = m_Topic.Parent
            End While
        End Sub

        ''' <summary>
        ''' Gives the topic's map the focus.
        ''' </summary>
        Public Sub Focus()
            If DocumentValue.Documents.ActiveDocument IsNot DocumentValue Then DocumentValue.Activate()
        End Sub

        Public Property Filtered As Boolean
            Get
                Return FilteredValue
            End Get
            Set(ByVal value As Boolean)
                FilteredValue = value
            End Set
        End Property

        Public ReadOnly Property Collapsed As Boolean
            Get
                Return CollapsedValue
            End Get
        End Property

        ''' <summary>
        ''' Shows the branch down to Level levels below this topic; deeper branches collapse.
        ''' </summary>
        Public Sub SetLevelOfDetail(ByVal Level As Integer)
            p_ShowLevels(Level)
        End Sub

        Public ReadOnly Property Task As Task
            Get
                Return TaskValue
            End Get
        End Property

        Public ReadOnly Property Icons(Optional ByVal Visible As Boolean = True) As Icons
            Get
                Return New Icons(Me)
            End Get
        End Property

        Public ReadOnly Property TextLabels As TextLabels
            Get
                Return New TextLabels(Me)
            End Get
        End Property

        Public ReadOnly Property Notes As Notes
            Get
                Return NotesValue
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return New Hyperlinks(Me)
            End Get
        End Property

        ''' <summary>
        ''' Adds a hyperlink to the topic with the given Guid in the map file Path (this map when
        ''' Path is empty). The address is the map's file URI with the escaped Guid as fragment,
        ''' e.g. file:///C:/maps/a.mmap#oid=AAECAwQFBgcICQoLDA0ODw%3D%3D; a map not yet saved has
        ''' only its name before the fragment.
        ''' </summary>
        Public Sub CreateHyperlinkToTopicByGuid(ByVal Guid As String, Optional ByVal Path As String = "")
            If String.IsNullOrEmpty(Path) Then Path = DocumentValue.FullName
            If System.IO.Path.IsPathRooted(Path) Then Path = New Uri(System.IO.Path.GetFullPath(Path)).AbsoluteUri
            Hyperlinks.AddHyperlink(Path & "#oid=" & Uri.EscapeDataString(Guid))
        End Sub

        Public ReadOnly Property FillColor As TopicColor
            Get
                Return FillColorValue
            End Get
        End Property

        Public ReadOnly Property TextColor As TopicColor
            Get
                Return TextColorValue
            End Get
        End Property

        Public ReadOnly Property BusinessTopic As BusinessTopic
            Get
                Return New BusinessTopic(Me)
            End Get
        End Property

        Public ReadOnly Property DataContainer As DataContainer
            Get
                Return DataContainerValue
            End Get
        End Property

        ''' <summary>
        ''' The topic and its branch as an ap:Topic element. Setting it rebuilds the topic and its
        ''' branch from the XML; ids already used elsewhere in the map are replaced.
        ''' </summary>
        Public Property Xml As String
            Get
                Return MapXml.f_TopicToXml(Me)
            End Get
            Set(ByVal value As String)
                Dim o_Xml As New System.Xml.XmlDocument
                o_Xml.LoadXml(value)
                p_Modify(Sub()
                             DocumentValue.p_SuspendEvents()
                             Try
                                 MapXml.p_ReadTopic(Me, o_Xml.DocumentElement, False)
                             Finally
                                 DocumentValue.p_ResumeEvents()
                             End Try
                         End Sub)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A live view of one list of topics (subtopics, floating topics or callouts).
    ''' </summary>
    Public Class Topics
        Implements IEnumerable

        Private ReadOnly m__Owner As Topic
        Private ReadOnly l__List As List(Of Topic)
        Private ReadOnly e__Kind As Topic.TopicKind

        Friend Sub New(ByVal m_Owner As Topic, ByVal l_List As List(Of Topic), ByVal e_Kind As Topic.TopicKind)
            m__Owner = m_Owner
            l__List = l_List
            e__Kind = e_Kind
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return l__List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Topic
            Get
                Return l__List(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of Topic)(l__List).GetEnumerator()
        End Function

        ''' <summary>
        ''' Adds a topic to the list. Given the path of a map part file (.mmmp), the part's topics
        ''' are inserted as the new topic's branch; otherwise the text becomes the new topic's text.
        ''' </summary>
        Public Function Add(ByVal Text As String) As Topic
            If Not String.IsNullOrEmpty(Text) AndAlso System.IO.File.Exists(Text) Then
                Return m__Owner.f_InsertMapPart(Text, e__Kind)
            End If
            Return m__Owner.f_AddChild(Text, e__Kind)
        End Function

    End Class

End Namespace
