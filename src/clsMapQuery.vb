Imports Mindjet.MindManager.Interop

''' <summary>
''' Collects business topics from one document into a schedule. Execute then loads the source asset
''' data and runs each scheduled topic's query, rendering the results into the map or a task-pane
''' tree. With nothing scheduled, a test query string yields a DataTable instead. The expected order
''' is AddToSchedule any number of times, then Execute, then read ErrorLog or QueryDataTable, then
''' Reset before scheduling another document.
''' </summary>
Friend Class clsMapQuery
    Public Enum enumQueryRangeSelector As Integer '(lookup)
        qrs_Document = 0
        qrs_SelectedTrees = 1
        qrs_SelectedTopics = 2
        qrs_Tree = 3
        qrs_Topic = 4
    End Enum

    ''' <summary>
    ''' Set to True only while Execute runs. While it is set, AddToSchedule adds nothing and returns
    ''' zero.
    ''' </summary>
    Private b__Busy As Boolean = False 'flag Busy state
    Private s__TestQuery As String = String.Empty 'vco query string if ad hoc test query requesting a flat dataset
    Private m__ScheduleTopics As New List(Of Topic) 'list of business topics to be run from same map/document 
    Private m__QueryDocument As Document = Nothing '(strong ref!) location for dashboards
    Private o__QueryVCOTree As clsVCOTree = Nothing ' VCO result container
    Private o__QueryDataTable As DataTable = Nothing ' VCO result container for test queries requesting a flat dataset
    Private o__RootDoc As clsSourceDoc = Nothing ' source document 

    Friend Sub New()
        'mem init
    End Sub

    Friend Sub Destroy()
        Reset()
        m__ScheduleTopics = Nothing
    End Sub

    'queuing operations
    Friend Function AddToSchedule(ByVal e_Range As enumQueryRangeSelector, ByVal o_Map As clsMap) As Integer
        Dim i_Added As Integer = 0
        Select Case e_Range
            Case enumQueryRangeSelector.qrs_Document 'add all business topics in the document
                i_Added = i_Added + AddToSchedule(e_Range, o_Map.Document, o_Map.Document.VisibleCentralTopic)
            Case enumQueryRangeSelector.qrs_SelectedTopics, enumQueryRangeSelector.qrs_SelectedTrees
                'add business topics in the selected subtrees and floating topics
                Dim m_SelectedTopics As New List(Of Topic)
                o_Map.Selection.GetSelectedTopics(m_SelectedTopics)
                For Each m_SelectedTopic As Topic In m_SelectedTopics
                    i_Added = i_Added + AddToSchedule(e_Range, o_Map.Document, m_SelectedTopic)
                Next
                ' The temporary selection list is handed back for clearing once every selected
                ' topic has been visited.
                o_Map.Selection.ClearSelectedTopicList(m_SelectedTopics)
        End Select
        Return i_Added
    End Function

    ''' <summary>
    ''' Recursive worker that returns the count added by this topic and everything below it. It does
    ''' nothing while Busy, or when the document differs from one already held. Switching to another
    ''' document therefore needs Reset first.
    ''' </summary>
    Friend Function AddToSchedule(ByVal e_Range As enumQueryRangeSelector, ByVal m_QueryDocument As Document, ByVal m_Topic As Topic) As Integer

        Dim i_Added As Integer = 0
        If Me.Busy = False Then
            If m_QueryDocument Is Me.m__QueryDocument = True Or Me.m__QueryDocument Is Nothing Then
                Me.m__QueryDocument = m_QueryDocument 'save a strong reference to prevent disposal and associated exception on return from interop call
                ' Contains stops duplicates when the same topic is reached twice, for example
                ' through a selected tree and also a selected descendant of it. A topic with the
                ' blocking stock icon is skipped together with its entire subtree.
                If Not Me.m__ScheduleTopics.Contains(m_Topic) AndAlso Not m_Topic.Icons(False).HasStockIcon(Utilities.f_StockIconURNtoCode(My.Resources.Resources.T_IconBlockingSig)) Then
                    'add as busines object and proceed to look for queries in child topics.
                    If BusinessTopics.f_HasBusinessTopic(m_Topic) Then
                        Me.m__ScheduleTopics.Add(m_Topic)
                        i_Added = i_Added + 1
                    End If
                    BusinessTopics.p_QueryUnpack(m_Topic)
                    Select Case e_Range
                        ' qrs_SelectedTopics and qrs_Topic stop at the topic itself. The other
                        ' ranges descend into subtopics, and then into floating topics from the
                        ' central topic or into callouts from any other topic. Example: a document
                        ' whose central topic is not a business topic but has three business
                        ' subtopics and one floating business topic returns 4.
                        Case enumQueryRangeSelector.qrs_Document, enumQueryRangeSelector.qrs_SelectedTrees, enumQueryRangeSelector.qrs_Tree 'search child topics and floating topics for additional queries
                            Dim m_ChildTopic As Topic = Nothing
                            For Each m_ChildTopic In m_Topic.SubTopics(False)
                                i_Added = i_Added + AddToSchedule(e_Range, m_QueryDocument, m_ChildTopic)
                            Next
                            If m_Topic.IsCentralTopic Then
                                'find floating topics
                                For Each m_ChildTopic In m_Topic.Document.FloatingTopics(False)
                                    i_Added = i_Added + AddToSchedule(e_Range, m_QueryDocument, m_ChildTopic)
                                Next
                            Else
                                'find detached callouts
                                For Each m_ChildTopic In m_Topic.CalloutTopics(False)
                                    i_Added = i_Added + AddToSchedule(e_Range, m_QueryDocument, m_ChildTopic)
                                Next
                            End If
                            m_ChildTopic = Nothing
                    End Select
                End If
            End If
        End If
        Return i_Added
    End Function

    Friend ReadOnly Property Busy() As Boolean
        Get
            Return Me.b__Busy
        End Get
    End Property
    'source map document
    Friend Property QueryDocument() As Document
        Get
            Return Me.m__QueryDocument
        End Get
        Set(ByVal value As Document)
            Me.m__QueryDocument = value
        End Set
    End Property
    'queued item count (!executed!)
    Friend ReadOnly Property ScheduleCount() As Integer
        Get
            ' Counts queued topics, not executed ones. The list is emptied only by Reset, so the
            ' count stays the same after Execute.
            Return Me.m__ScheduleTopics.Count
        End Get
    End Property
    'error stuff
    Friend ReadOnly Property HasErrors() As Boolean
        Get
            ' Reads the backing field directly so that checking for errors does not create an
            ' empty list. The ErrorLog getter creates the list lazily on first use.
            HasErrors = False
            If s__ErrorLog IsNot Nothing Then
                HasErrors = Me.ErrorLog.Count > 0
            End If
        End Get
    End Property
    Private s__ErrorLog As List(Of String) = Nothing
    Friend ReadOnly Property ErrorLog() As List(Of String)
        Get
            If Me.s__ErrorLog Is Nothing Then
                Me.s__ErrorLog = New List(Of String)
            End If
            Return Me.s__ErrorLog
        End Get
    End Property
    Friend Sub SubmitError(ByVal s_Error As String)
        Me.ErrorLog.Add(s_Error)
    End Sub

    'result tests
    Friend ReadOnly Property HasDataTable() As Boolean
        Get
            Return Me.o__QueryDataTable IsNot Nothing
        End Get
    End Property
    Friend Property TestQuery() As String
        Get
            Return Me.s__TestQuery
        End Get
        Set(ByVal s_Value As String)
            Me.s__TestQuery = s_Value
        End Set
    End Property
    Friend ReadOnly Property QueryDataTable() As DataTable
        Get
            Return Me.o__QueryDataTable
        End Get
    End Property

    'empties the queue
    Friend Sub Reset()
        ' Clears every list slot before clearing the list. Reset also empties the error log and
        ' disposes any test DataTable, so callers must read results before calling it.
        For i_Index As Integer = 0 To Me.m__ScheduleTopics.Count - 1
            Me.m__ScheduleTopics(i_Index) = Nothing
        Next
        Me.m__ScheduleTopics.Clear()
        Me.m__QueryDocument = Nothing '-strong reference
        If Me.HasErrors = True Then
            Me.ErrorLog.Clear()
        End If

        If Me.o__QueryDataTable IsNot Nothing Then
            Me.o__QueryDataTable.Dispose()
            Me.o__QueryDataTable = Nothing
        End If

        Me.b__Busy = False '1
        Me.m__QueryDocument = Nothing '2
        ' Once the test query is cleared, a following Execute with an empty schedule does nothing.
        Me.s__TestQuery = String.Empty 'prevent endless loop
    End Sub

    'run the queries/plugins etc in the queue
    Friend Sub Execute()
        ' Without a document, or with neither scheduled topics nor a test query, Execute returns
        ' silently and makes no progress updates. Busy stays False in that case.
        If Me.m__QueryDocument IsNot Nothing And (Me.m__ScheduleTopics.Count > 0 Or Me.s__TestQuery.Length > 0) Then
            Me.b__Busy = True
            ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Start, "", "")
            ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Scanning, "", "")
            'load the source asset database and run query
            Dim s_DocumentFullName As String = Me.m__QueryDocument.FullName
            ConnectFunctions.o_G.Database.StartQuerySession()
            If Not ConnectFunctions.o_G.SourceDocs.IsLoaded(s_DocumentFullName) Then
                'every query is designed to start from here, so we use dla_LoadAll, not dla_ReloadAll, thereby building the VCO tree once.
                Me.o__RootDoc = ConnectFunctions.o_G.SourceDocs.Subscribe(ConnectFunctions.o_G.Options.SessionID, s_DocumentFullName, clsDocLink.enumDocLinkAction.dla_LoadAll, False)
            Else
                'synchronise asset/tag database with latest complementary asset changes
                Me.o__RootDoc = ConnectFunctions.o_G.SourceDocs(s_DocumentFullName)
                ' For a document that is already loaded, the existing source document is flagged
                ' for reload before it is subscribed again with dla_ReloadAll.
                Me.o__RootDoc.IsReloadRequired(False) = True
                ConnectFunctions.o_G.SourceDocs.Subscribe(ConnectFunctions.o_G.Options.SessionID, s_DocumentFullName, clsDocLink.enumDocLinkAction.dla_ReloadAll, False)
            End If 'If o_G.SourceDocs.IsLoaded(s_DocumentFullName) = False Then
            ConnectFunctions.o_G.SourceDocs.RemoveUnsubscribedDocuments()
            ' The test query runs only when no topics are scheduled. If both are present, the
            ' scheduled topics run and the test query is ignored.
            If Me.m__ScheduleTopics.Count = 0 Then
                Me.p_RunTestQuery()
            Else
                ' The task-pane tree and its title are cleared once, before any topic is rendered,
                ' and not again for each topic. BeginUpdate here is paired with EndUpdate after
                ' the transaction.
                ConnectFunctions.o_G.RMPane.TreeViewTitle = String.Empty
                ConnectFunctions.o_G.RMPane.TreeViewControl.Nodes.Clear()
                ConnectFunctions.o_G.RMPane.RefreshableMap = Nothing
                ConnectFunctions.o_G.RMPane.TreeViewControl.BeginUpdate() 'suspend treeview updates
                Dim o_Transaction As New clsTransactionWrapper("Query Results")
                ' All scheduled topics are processed inside this single wrapper call, which passes
                ' the query document to p_QueryTopicCallback.
                o_Transaction.Execute(Me.m__QueryDocument, AddressOf Me.p_QueryTopicCallback, False, "", "")
                ' The field holds whatever the last processed topic's query returned, and that
                ' tree is destroyed here after rendering.
                If Me.o__QueryVCOTree Is Nothing = False Then
                    Me.o__QueryVCOTree.Destroy()
                    Me.o__QueryVCOTree = Nothing
                End If
                o_Transaction.Destroy()
                ConnectFunctions.o_G.RMPane.TreeViewControl.EndUpdate() 'resume treeview updates
                ' The title and the refreshable map are set only when the document's dashboard
                ' goes to the task pane. This happens after EndUpdate.
                If ConnectFunctions.o_G.Maps(Me.m__QueryDocument, False).DashDestination = Utilities.enumDashDestination.dde_Taskpane Then
                    ConnectFunctions.o_G.RMPane.TreeViewTitle = Commons.f_CleanTopicText(Me.m__QueryDocument.CentralTopic.Text)
                    ConnectFunctions.o_G.RMPane.RefreshableMap = ConnectFunctions.o_G.Maps(Me.m__QueryDocument, False)
                End If
            End If
            ' o__RootDoc is valid only during Execute. The callback reads its Assets for every
            ' query.
            Me.o__RootDoc = Nothing
            Me.b__Busy = False
            ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Finished, "", "")
        End If
    End Sub

    ''' <summary>
    ''' For each valid scheduled topic, subtopics carrying the Exclude attribute are removed first.
    ''' Then, if the business topic is active, its query is built, run and rendered. Each topic has
    ''' its own Try, so an exception is logged and the remaining topics still run.
    ''' </summary>
    Private Sub p_QueryTopicCallback(ByVal m_QueryDocument As Document)

        'run the resultsets and populate the map
        Dim s_QueryError As String = String.Empty
        For Each m_Topic As Topic In Me.m__ScheduleTopics
            Try
                ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Preparing, "", "")
                If m_Topic.IsValid Then
                    Dim b_RerunRequired As Boolean = True
                    ' The scan restarts after every deletion, so enumeration never continues over
                    ' a collection that just changed. Three excluded subtopics take four passes:
                    ' three that each delete one, and a final pass that finds none.
                    While b_RerunRequired
                        b_RerunRequired = False 'rs
                        For Each m_SubTopic As Topic In m_Topic.SubTopics(True)
                            If m_SubTopic.HasAttributesNamespace("http://www.peldelix.com/resultsmanager/3") AndAlso m_SubTopic.Attributes("http://www.peldelix.com/resultsmanager/3").HasAttribute("Exclude") Then
                                m_SubTopic.Delete()
                                b_RerunRequired = True
                                Exit For 'rs
                            End If
                        Next 'For Each m_SubTopic As Topic In m_Topic.SubTopics(True)
                    End While 'While b_RerunRequired
                    ' An inactive business topic still gets the Exclude cleanup but runs no query.
                    If BusinessTopics.f_ReadBTActiveFlag(m_Topic) Then
                        Dim s_Title As String = Commons.f_CleanTopicText(m_Topic.Text)
                        Dim i_TitleColour As Integer = m_Topic.TextColor.Value
                        Dim s_SelectClause As String = BusinessTopics.f_ReadBTSelectClause(m_Topic).Trim 'NOTE remember to incorporate results retrieved from an assembled custom field into the assembled query
                        Dim s_WhereClause As String = BusinessTopics.f_ReadBTWhereClause(m_Topic).Trim
                        Dim s_OrderbyClause As String = BusinessTopics.f_ReadBTOrderbyClause(m_Topic).Trim
                        Dim s_AdvancedSQL As String = BusinessTopics.f_ReadBTAdvancedSQL(m_Topic).Trim
                        Dim s_QueryString As String
                        ' The trimmed clauses are assembled into one query string. That string and
                        ' the separate clauses both go to QueryToTree, and the assembled string
                        ' also appears in any failure message.
                        s_QueryString = ConnectFunctions.o_G.Database.f_AssembleQuery(clsDatabase.enumQueryClass.qcs_Full, s_SelectClause, s_WhereClause, s_OrderbyClause, s_AdvancedSQL)
                        ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Querying, "", "")
                        Me.o__QueryVCOTree = ConnectFunctions.o_G.Database.QueryToTree(s_SelectClause, s_WhereClause, s_OrderbyClause, s_QueryString, Me.o__RootDoc.Assets, s_QueryError)
                        If Me.o__QueryVCOTree Is Nothing Then
                            ' {0} is a line break, {1} the query and {2} the error text. After
                            ' logging, the loop moves on to the next topic.
                            Me.ErrorLog.Add(String.Format("Query:{0}""{1}""{0}{0}Failed with the message:{0}""{2}""", vbCrLf, s_QueryString, s_QueryError))
                        Else
                            Me.o__QueryVCOTree.TitleText = s_Title 'presentation options
                            Me.o__QueryVCOTree.TitleColour = i_TitleColour 'presentation options
                            Me.o__QueryVCOTree.QueryDocument = m_QueryDocument.FullName
                            Me.o__QueryVCOTree.QueryGuid = m_Topic.Guid
                            ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Rendering, "", "")
                            Me.o__QueryVCOTree.RootNode.PrefillOrderingNode(Me, Me.o__QueryVCOTree) 'apply secondary order overrides
                            Dim e_DashDestination As Utilities.enumDashDestination = ConnectFunctions.o_G.Maps(m_QueryDocument, True).DashDestination
                            Select Case e_DashDestination
                                Case Utilities.enumDashDestination.dde_ThisMap, Utilities.enumDashDestination.dde_ThisMapNoRoot
                                    ' Topic events are suspended only while rendering into the
                                    ' map. The Finally block restores them even if rendering
                                    ' throws, and the same flag variable is passed to both calls.
                                    Dim b_SuspendTopicInsertedEvent As Boolean = False
                                    Events.p_SuspendTopicEvents(b_SuspendTopicInsertedEvent)
                                    Try
                                        Me.o__QueryVCOTree.RenderToTopics(m_Topic, e_DashDestination)
                                    Finally
                                        Events.p_RestoreTopicEvents(b_SuspendTopicInsertedEvent)
                                    End Try
                                Case Utilities.enumDashDestination.dde_Taskpane
                                    ' Rendering goes to the same tree control for every topic that
                                    ' targets the task pane, and the dashboard page is activated
                                    ' each time.
                                    Me.o__QueryVCOTree.RenderToTreeview(s_Title, ConnectFunctions.o_G.RMPane.TreeViewControl)
                                    Ribbon.p_ActivateTaskPane(clsRMPane.enumTaskPanePage.tpp_Dashboard, TriState.True)
                            End Select
                        End If 'in VCO tree
                    End If 'valid business topic
                End If 'valid topic
            Catch ex As Exception
                ' Only the exception message is kept; the stack trace is not logged.
                Me.ErrorLog.Add(ex.Message)
            End Try
        Next 'next schedule topic
    End Sub


    Private Sub p_RunTestQuery()
        Dim s_ErrorText As String = String.Empty
        If Me.s__TestQuery.Length > 0 Then 'query environment yet to support clauses other than select
            ' The flat query gets Nothing in place of the asset collection that the tree queries
            ' receive from the root document.
            Me.o__QueryDataTable = ConnectFunctions.o_G.Database.QueryToDataTable(Me.s__TestQuery, Nothing, s_ErrorText)
            If Me.o__QueryDataTable Is Nothing Then
                ' {0} is a line break, {1} the test query and {2} the error text. On failure
                ' QueryDataTable stays Nothing, so HasDataTable reports False.
                Me.ErrorLog.Add(String.Format("Query: ""{1}""{0}failed with the message:{0}{2}", vbCrLf, Me.s__TestQuery, s_ErrorText))
            End If
        Else
            Me.ErrorLog.Add("No query submitted")
        End If
    End Sub

End Class
