' Stand-in for the mind-mapping host's interop library: the open documents and the document (map)
' object. A map lives in memory as a tree of Topic objects; Xml, Save and Documents.Open turn it
' into and out of the host's map file format (see MapXml.vb).


Namespace Mindjet.MindManager.Interop

    ''' <summary>
    ''' The host's collection of open maps. One instance belongs to the Application.
    ''' </summary>
    Public Class Documents
        Implements IEnumerable

        Private ReadOnly m__Application As Application
        Private ReadOnly m__List As New List(Of Document)
        Private m__Active As Document = Nothing
        Private i__Untitled As Integer = 0

        Friend Sub New(ByVal app As Application)
            m__Application = app
        End Sub

        Friend ReadOnly Property Application As Application
            Get
                Return m__Application
            End Get
        End Property

        ''' <summary>
        ''' The map window the user is in; Nothing when no map is open.
        ''' </summary>
        Friend ReadOnly Property ActiveDocument As Document
            Get
                Return m__Active
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m__List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Document
            Get
                Return m__List(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of Document)(m__List).GetEnumerator()
        End Function

        ''' <summary>
        ''' Opens a map file (a zip holding Document.xml). A map that is already open is returned as
        ''' it is. The opened map becomes the active one.
        ''' </summary>
        Public Function Open(ByVal FileName As String, Optional ByVal Password As String = "", Optional ByVal ReadOnly_ As Boolean = False) As Document
            Dim s_FullName As String = System.IO.Path.GetFullPath(FileName)
            Dim m_Document As Document = Nothing

            For Each m_Open As Document In m__List
                If String.Compare(m_Open.FullName, s_FullName, True) = 0 Then
                    m_Document = m_Open
                    Exit For
                End If
            Next

            If m_Document Is Nothing Then
                m_Document = New Document(Me, s_FullName, System.IO.Path.GetFileName(s_FullName), MapXml.f_DocumentTypeFromFile(s_FullName), ReadOnly_)
                MapXml.p_ReadMap(m_Document, MapXml.f_ReadMapFile(s_FullName))
                m__List.Add(m_Document)
            End If

            m_Document.Activate()
            Return m_Document
        End Function

        ''' <summary>
        ''' Creates a new, unsaved map ("Map1", "Map2", ...) whose FullName equals its Name.
        ''' </summary>
        Public Function Add(Optional ByVal Visible As Boolean = True) As Document
            i__Untitled += 1
            Dim s_Name As String = "Map" & i__Untitled.ToString
            Dim m_Document As New Document(Me, s_Name, s_Name, MmDocumentType.mmDocumentTypeMap, False)
            m_Document.p_CreateCentralTopic()
            m__List.Add(m_Document)
            m_Document.Activate()
            Return m_Document
        End Function

        Friend Sub p_SetActive(ByVal m_Document As Document)
            m__Active = m_Document
        End Sub

        Friend Sub p_Remove(ByVal m_Document As Document)
            m__List.Remove(m_Document)
            If m__Active Is m_Document Then
                m__Active = Nothing
                If m__List.Count > 0 Then m__List(m__List.Count - 1).Activate()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' One open map.
    ''' </summary>
    Public Class Document

        Private ReadOnly m__Documents As Documents
        Private s__FullName As String
        Private s__Name As String
        Private ReadOnly e__Type As MmDocumentType
        Private ReadOnly b__ReadOnly As Boolean
        Private b__IsValid As Boolean = True
        Private i__EventsSuspended As Integer = 0
        Private ReadOnly m__MapMarkerGroups As MapMarkerGroups
        Private ReadOnly m__Selection As Selection

        Friend CentralTopicValue As Topic = Nothing
        Friend ReadOnly AttributeStore As New AttributeStore
        Friend ViewMode As MmViewMode = MmViewMode.mmViewModeMapView

        ''' <summary>
        ''' Map-level elements the model does not interpret (relationships, style defaults), kept as
        ''' read so that a save writes them back unchanged.
        ''' </summary>
        Friend ReadOnly PreservedElements As New List(Of System.Xml.XmlElement)

        Friend Sub New(ByVal docs As Documents, ByVal s_FullName As String, ByVal s_Name As String, ByVal e_Type As MmDocumentType, ByVal b_ReadOnly As Boolean)
            m__Documents = docs
            s__FullName = s_FullName
            s__Name = s_Name
            e__Type = e_Type
            b__ReadOnly = b_ReadOnly
            m__MapMarkerGroups = New MapMarkerGroups(Me)
            m__Selection = New Selection(Me)
        End Sub

        Friend Sub p_CreateCentralTopic()
            CentralTopicValue = New Topic(Me, Topic.TopicKind.tk_Central, Nothing)
            CentralTopicValue.p_SetDefaultText("Central Topic")
        End Sub

#Region "Host events"

        ''' <summary>
        ''' Passes a change to the host's event sinks, unless a map is being built from XML.
        ''' </summary>
        Friend Sub p_RaiseHostEvent(ByVal e_Flag As MmEventFlag, ByVal e_Time As MmEventTime, ByVal o_Source As Object)
            If i__EventsSuspended = 0 AndAlso b__IsValid AndAlso m__Documents.Application IsNot Nothing Then
                m__Documents.Application.RaiseHostEvent(e_Flag, e_Time, o_Source)
            End If
        End Sub

        Friend Sub p_SuspendEvents()
            i__EventsSuspended += 1
        End Sub

        Friend Sub p_ResumeEvents()
            i__EventsSuspended -= 1
        End Sub

#End Region

        Friend ReadOnly Property Documents As Documents
            Get
                Return m__Documents
            End Get
        End Property

        ''' <summary>
        ''' The attribute bag of the map for one namespace.
        ''' </summary>
        Default Public ReadOnly Property Attributes(ByVal AttributesNamespace As String) As Attributes
            Get
                Return New Attributes(AttributeStore, AttributesNamespace, Nothing)
            End Get
        End Property

        Public Function HasAttributesNamespace(ByVal AttributesNamespace As String) As Boolean
            Return AttributeStore.HasNamespace(AttributesNamespace)
        End Function

        Public Sub Activate()
            m__Documents.p_SetActive(Me)
            p_RaiseHostEvent(MmEventFlag.mmEventFlagDocumentActivated, MmEventTime.mmEventTimeAfter, Me)
        End Sub

        Public Sub Close()
            p_RaiseHostEvent(MmEventFlag.mmEventFlagDocumentClosed, MmEventTime.mmEventTimeBefore, Me)
            b__IsValid = False
            If CentralTopicValue IsNot Nothing Then CentralTopicValue.p_Invalidate()
            m__Documents.p_Remove(Me)
        End Sub

        ''' <summary>
        ''' Writes the map to FullName as a zip with Document.xml at its root; other entries of an
        ''' existing file are kept. A map never saved goes to the user's Documents folder as
        ''' Name.mmap and takes that path as its FullName.
        ''' </summary>
        Public Sub Save()
            If s__FullName = s__Name Then
                s__FullName = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), s__Name & ".mmap")
            End If
            MapXml.p_WriteMapFile(s__FullName, Xml)
        End Sub

        ''' <summary>
        ''' Writes the map to another file, which then becomes the map's FullName and Name.
        ''' </summary>
        Public Sub SaveAs(ByVal FileName As String)
            s__FullName = System.IO.Path.GetFullPath(FileName)
            s__Name = System.IO.Path.GetFileName(s__FullName)
            MapXml.p_WriteMapFile(s__FullName, Xml)
        End Sub

        Public ReadOnly Property CentralTopic As Topic
            Get
                Return CentralTopicValue
            End Get
        End Property

        Public ReadOnly Property VisibleCentralTopic As Topic
            Get
                Return CentralTopicValue
            End Get
        End Property

        Public ReadOnly Property FloatingTopics(Optional ByVal Visible As Boolean = False) As Topics
            Get
                Return New Topics(CentralTopicValue, CentralTopicValue.FloatingList, Topic.TopicKind.tk_Floating)
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return s__FullName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return s__Name
            End Get
        End Property

        Public ReadOnly Property Type As MmDocumentType
            Get
                Return e__Type
            End Get
        End Property

        Public ReadOnly Property IsEditable As Boolean
            Get
                Return Not b__ReadOnly
            End Get
        End Property

        Public ReadOnly Property IsFlowchart As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return b__IsValid
            End Get
        End Property

        Public ReadOnly Property ActiveViewMode As MmViewMode
            Get
                Return ViewMode
            End Get
        End Property

        Public ReadOnly Property MapMarkerGroups As MapMarkerGroups
            Get
                Return m__MapMarkerGroups
            End Get
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return m__Selection
            End Get
        End Property

        Public ReadOnly Property Range(ByVal RangeType As MmRange, Optional ByVal Visible As Boolean = True) As Range
            Get
                Return New Range(Me, RangeType)
            End Get
        End Property

        Public Function NewTransaction(ByVal UndoCaption As String) As Transaction
            Return New Transaction(Me, UndoCaption)
        End Function

        ''' <summary>
        ''' The whole map in the host's XML format, built from the model on each call.
        ''' </summary>
        Public ReadOnly Property Xml As String
            Get
                Return MapXml.f_MapToXml(Me)
            End Get
        End Property

        ''' <summary>
        ''' Every topic of the map: the central topic and all its descendants, floating topics and
        ''' callouts included.
        ''' </summary>
        Friend Function f_AllTopics() As List(Of Topic)
            Dim l_Topics As New List(Of Topic)
            If CentralTopicValue IsNot Nothing Then CentralTopicValue.p_CollectTree(l_Topics)
            Return l_Topics
        End Function

        Friend Function f_FindTopic(ByVal g_Guid As System.Guid) As Topic
            For Each m_Topic As Topic In f_AllTopics()
                If m_Topic.GuidValue = g_Guid Then Return m_Topic
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' The selected objects of a map; the first one is the primary topic.
    ''' </summary>
    Public Class Selection
        Implements IEnumerable

        Private ReadOnly m__Document As Document
        Private ReadOnly l__Items As New List(Of DocumentObject)

        Friend Sub New(ByVal m_Document As Document)
            m__Document = m_Document
        End Sub

        Public ReadOnly Property PrimaryTopic As Topic
            Get
                For Each o_Item As DocumentObject In l__Items
                    If TypeOf o_Item Is Topic Then Return CType(o_Item, Topic)
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property HasTopic As Boolean
            Get
                Return PrimaryTopic IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return l__Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of DocumentObject)(l__Items).GetEnumerator()
        End Function

        Friend Sub p_SelectOnly(ByVal o_Item As DocumentObject)
            l__Items.Clear()
            l__Items.Add(o_Item)
            m__Document.p_RaiseHostEvent(MmEventFlag.mmEventFlagDocumentSelectionChanged, MmEventTime.mmEventTimeAfter, m__Document)
        End Sub

        ''' <summary>
        ''' Adds an object to the selection, as a Ctrl+click on it does.
        ''' </summary>
        Public Sub Add(ByVal Item As DocumentObject)
            If l__Items.Contains(Item) Then Return
            l__Items.Add(Item)
            m__Document.p_RaiseHostEvent(MmEventFlag.mmEventFlagDocumentSelectionChanged, MmEventTime.mmEventTimeAfter, m__Document)
        End Sub

        Friend Sub p_Unselect(ByVal o_Item As DocumentObject)
            If l__Items.Remove(o_Item) Then
                m__Document.p_RaiseHostEvent(MmEventFlag.mmEventFlagDocumentSelectionChanged, MmEventTime.mmEventTimeAfter, m__Document)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A range of a map's objects; only the whole-map range is modelled.
    ''' </summary>
    Public Class Range

        Private ReadOnly m__Document As Document
        Private ReadOnly e__RangeType As MmRange

        Friend Sub New(ByVal m_Document As Document, ByVal e_RangeType As MmRange)
            m__Document = m_Document
            e__RangeType = e_RangeType
        End Sub

        ''' <summary>
        ''' The topic whose Guid (Base64 of its 16 bytes) is given; Nothing if there is none.
        ''' </summary>
        Public Function FindByGuid(ByVal Guid As String) As DocumentObject
            Dim g_Guid As System.Guid
            Try
                g_Guid = New System.Guid(Convert.FromBase64String(Guid))
            Catch ex As Exception
                Return Nothing
            End Try
            If e__RangeType = MmRange.mmRangeSelection Then
                For Each o_Item As DocumentObject In m__Document.Selection
                    If TypeOf o_Item Is Topic AndAlso CType(o_Item, Topic).GuidValue = g_Guid Then Return o_Item
                Next
                Return Nothing
            End If
            Return m__Document.f_FindTopic(g_Guid)
        End Function

    End Class

    ''' <summary>
    ''' One undo step: Start raises Execute, in which the caller edits the map.
    ''' </summary>
    Public Class Transaction

        Private ReadOnly m__Document As Document
        Private ReadOnly s__UndoCaption As String
        Private b__IsExecuting As Boolean = False

        Public Event Execute(ByVal pDocument As Document)

        Friend Sub New(ByVal m_Document As Document, ByVal s_UndoCaption As String)
            m__Document = m_Document
            s__UndoCaption = s_UndoCaption
        End Sub

        Public Property IsUndoable As Boolean = False

        Public ReadOnly Property IsExecuting As Boolean
            Get
                Return b__IsExecuting
            End Get
        End Property

        Public Sub Start()
            b__IsExecuting = True
            Try
                RaiseEvent Execute(m__Document)
            Finally
                b__IsExecuting = False
            End Try
        End Sub

    End Class

End Namespace
