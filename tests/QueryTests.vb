Imports System.Reflection
Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>The Query group, the query forms and the query business type's commands.</summary>
Public Class QueryTests

    ''' <summary>
    ''' Attribute namespace checked on the first result topic, which must carry an "Exclude"
    ''' attribute under it after a refresh.
    ''' </summary>
    Private Const NS As String = "http://www.peldelix.com/resultsmanager/3"
    ''' <summary>
    ''' Default where clause: the % wildcards on both sides match any summary containing "task", so
    ''' "Local task", "Remote task" and "Half task" all qualify.
    ''' </summary>
    Private Const Tasks As String = "vco_summary like '%task%'"
    ''' <summary>
    ''' Path of the saved source map, set by Dashboard; later steps use it to reopen the map, to
    ''' find its folder and to derive the cache file's name.
    ''' </summary>
    Private s_Src As String

    ''' <summary>
    ''' A saved dashboard: a local task, a topic linking a saved (and closed) source map that holds
    ''' "Remote task", and a query topic for tasks. Returns the query topic.
    ''' </summary>
    Private Function Dashboard(ByVal h As Host, Optional ByVal s_Where As String = Tasks) As Topic
        ' A fresh folder per call, named from a GUID in "N" format (32 hex digits, no hyphens),
        ' keeps each test's maps and cache files apart.
        Dim s_Dir As String = Path.Combine(Path.GetTempPath(), "qt" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(s_Dir)
        Dim d_Src As Document = h.App.Documents.Add()
        d_Src.CentralTopic.Text = "Source"
        ' Setting completion gives the topic task data at 0 percent, so it is returned as a task
        ' row and falls in the same percentage group as the local task.
        d_Src.CentralTopic.AddSubTopic("Remote task").Task.Complete = 0
        s_Src = Path.Combine(s_Dir, "source.mmap")
        ' The source is saved and then closed, so a refresh can only reach "Remote task" by
        ' reading the file the link points to.
        d_Src.SaveAs(s_Src)
        d_Src.Close()
        ' Adding and closing the source document can leave another map active; reactivating the
        ' dashboard makes the following topics go into it.
        h.Doc.Activate()
        h.AddTask("Local task")
        ' The hyperlink to the saved source is the only route from the dashboard to the remote
        ' task; the "Link" topic itself is no task and never appears among results.
        h.Central.AddSubTopic("Link").Hyperlinks.AddHyperlink(s_Src)
        Dim q As Topic = NewQuery(h, "Tasks", s_Where)
        ' The dashboard must be saved, because a refresh refuses an unsaved map; it goes into the
        ' same folder as the source.
        h.Doc.SaveAs(Path.Combine(s_Dir, "dash.mmap"))
        Return q
    End Function

    ''' <summary>
    ''' Makes a query topic under the central topic by attaching the query business type and writing
    ''' both clauses. An empty order clause means no ordering. Nothing is saved here, so callers
    ''' that refresh afterwards save the map first.
    ''' </summary>
    Private Shared Function NewQuery(ByVal h As Host, ByVal s_Title As String, ByVal s_Where As String, Optional ByVal s_Order As String = "") As Topic
        Dim q As Topic = h.Central.AddSubTopic(s_Title)
        BusinessTopics.p_AttachQueryBusinessType(q)
        BusinessTopics.p_WriteBTWhereClause(q, s_Where)
        BusinessTopics.p_WriteBTOrderbyClause(q, s_Order)
        Return q
    End Function

    ''' <summary>The texts of every topic below, depth first.</summary>
    Private Shared Function Texts(ByVal m_Topic As Topic) As List(Of String)
        ' Walks the subtree depth first, listing each topic before its children. The starting
        ' topic's own text is left out. Example: a query with children One (holding Two) and Three
        ' gives One, Two, Three.
        Dim l As New List(Of String)
        For Each t As Topic In m_Topic.SubTopics
            l.Add(t.Text)
            l.AddRange(Texts(t))
        Next
        Return l
    End Function

    ''' <summary>
    ''' Returns the first match in the same depth-first order as Texts, or Nothing when no topic
    ''' below has that text; the starting topic itself is never compared.
    ''' </summary>
    Private Shared Function Find(ByVal m_Topic As Topic, ByVal s_Text As String) As Topic
        For Each t As Topic In m_Topic.SubTopics
            If t.Text = s_Text Then Return t
            Dim f As Topic = Find(t, s_Text)
            If f IsNot Nothing Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs a user's steps on a modal form from its message loop, after the answering timer tick
    ''' has returned, so modal windows the steps open are answered too.
    ''' </summary>
    Private Shared Sub Later(ByVal f As Form, ByVal a As Action)
        ' BeginInvoke posts the steps to the form's message queue, so they run only after the
        ' current answer has returned; run at once, any modal they opened would nest inside the
        ' answering tick and go unanswered.
        f.BeginInvoke(a)
    End Sub

    ''' <summary>A command of the query business type's topic menu, by caption.</summary>
    Private Shared Function TypeCmd(ByVal h As Host, ByVal s_Caption As String) As Command
        ' Reads the context menu of the first registered business type, by the 1-based index of
        ' the interop collection; the caption resource is passed through f_Format so it compares
        ' like the menu's own caption.
        For Each c As Mindjet.MindManager.Interop.Control In h.App.BusinessTypeRegistry(1).ContextMenu
            If c.Command.Caption = f_Format(s_Caption) Then Return c.Command
        Next
        ' Failing loudly here makes a caption that no longer matches any menu entry show up as a
        ' clear error rather than a null command.
        Throw New Exception("No menu command " & s_Caption)
    End Function

    ''' <summary>
    ''' Flattens a tree view's nodes depth first, each node before its children, so a search can
    ''' reach nodes at any depth.
    ''' </summary>
    Private Shared Function Nodes(ByVal c As TreeNodeCollection) As List(Of TreeNode)
        Dim l As New List(Of TreeNode)
        For Each n As TreeNode In c
            l.Add(n)
            l.AddRange(Nodes(n.Nodes))
        Next
        Return l
    End Function

#Region "Jobs"

    <Fact>
    Public Sub RefreshAllRendersTasksOfThisMapAndOfTheLinkedMapUnderTheQuery()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       ' The click must report success; afterwards the query holds both tasks, the
                       ' one in this map and the one read through the link.
                       Assert.True(h.Click(R.T_BtnQueryRefreshAllCaption))
                       Dim l As List(Of String) = Texts(q)
                       Assert.Contains("Local task", l)
                       Assert.Contains("Remote task", l)
                       Assert.DoesNotContain("Link", l)
                       ' The Refresh button's top half does the same, replacing the first results.
                       Find(h.Central, "Local task").Text = "Local task 2"
                       Assert.True(h.Click(R.T_BtnQueryRefreshCaption))
                       ' One subtopic remains, so the earlier results were replaced rather than
                       ' added to. Skip(1) drops that container's own text, and sorting makes the
                       ' check independent of result order.
                       Assert.Equal(1, q.SubTopics.Count)
                       ' Interop collections are 1-based, so (1) is the first and only subtopic,
                       ' the results container.
                       Assert.True(q.SubTopics()(1).Attributes(NS).HasAttribute("Exclude"))
                       Assert.Equal({"Local task 2", "Remote task"}, Texts(q).Skip(1).OrderBy(Function(x) x))
                       ' Braces in a map's name reach the results' description as plain text.
                       h.Doc.SaveAs(Path.Combine(Path.GetDirectoryName(s_Src), "dash {1}.mmap"))
                       Assert.True(h.Click(R.T_BtnQueryRefreshCaption))
                       Assert.Equal({"Local task 2", "Remote task"}, Texts(q).Skip(1).OrderBy(Function(x) x))
                       Assert.Contains("dash {1}", q.SubTopics()(1).Notes.Text)
                       ' A label's numeric entities become the Unicode characters they number.
                       Find(h.Central, "Local task 2").TextLabels.AddTextLabel("&#8364;&#150;&#x1F600;")
                       Dim q3 As Topic = NewQuery(h, "Labels", "(ast_type = 110) and (ast_name = char(8364, 150, 128512))")
                       ' Saving first puts the new label and the new query into the file the
                       ' refresh reads.
                       h.Doc.Save()
                       Assert.True(h.Click(R.T_BtnQueryRefreshCaption))
                       Assert.Contains("Local task 2", Texts(q3))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RefreshSelectedRunsOnlyTheSelectedQuery()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       Dim q2 As Topic = NewQuery(h, "Local", "vco_summary like 'Local%'")
                       ' The second query only exists in the saved map after this save.
                       h.Doc.Save()
                       h.Select(q2)
                       Assert.True(h.Click(R.T_BtnQueryRefreshSelectedCaption))
                       ' The dashboard's first query was never refreshed, so its lack of subtopics
                       ' shows that only the selected query ran.
                       Assert.Equal(0, q.SubTopics.Count)
                       Assert.Contains("Local task", Texts(q2))
                       ' The 'Local%' pattern only matches summaries starting with "Local", so the
                       ' linked map's task must not appear.
                       Assert.DoesNotContain("Remote task", Texts(q2))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RefreshWritesACacheBesideTheSourceMapReplaysItAndWithCachesRebuildsIt()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       ' ChangeExtension swaps the ".mmap" suffix, so the cache sits beside the
                       ' source as source.cache.sql.
                       Dim s_Cache As String = Path.ChangeExtension(s_Src, ".cache.sql")
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       Assert.True(File.Exists(s_Cache))
                       ' The source map is saved again later, and its cache is newer still: the
                       ' next refresh replays the cache instead of reading the map.
                       File.WriteAllText(s_Cache, File.ReadAllText(s_Cache).Replace("Remote task", "Cached task"))
                       ' The map's time is set one minute ahead and the cache's two, so the cache
                       ' is the newer of the two files.
                       File.SetLastWriteTime(s_Src, Now.AddMinutes(1))
                       File.SetLastWriteTime(s_Cache, Now.AddMinutes(2))
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       Assert.Contains("Cached task", Texts(q))
                       ' Refreshing with caches reads the map again: the real task returns and the
                       ' rewritten cache no longer holds the edited name.
                       Assert.True(h.Click(R.T_BtnQueryRefreshWithCachesCaption))
                       Assert.Contains("Remote task", Texts(q))
                       Assert.DoesNotContain("Cached task", File.ReadAllText(s_Cache))
                       ' The rebuild setting is off again afterwards, so rebuilding applies to
                       ' that one command only.
                       Assert.False(ConnectFunctions.o_G.Options.RefreshCacheFiles)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PublishWritesAnEditedResultBackToTheSourceMap()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       ' Straight after a refresh there are no edits, so Publish is disabled.
                       Assert.False(h.Enabled(R.T_BtnQueryPublishCaption))
                       ' The source is opened so its topics can be read after publishing; opening
                       ' it makes it active, hence the reactivation of the dashboard.
                       Dim d_Src As Document = h.App.Documents.Open(s_Src)
                       h.Doc.Activate()
                       Find(q, "Remote task").Text = "Remote task renamed"
                       ' Renaming a result must leave the Publish command reported as checked
                       ' before it is clicked.
                       Assert.True(h.Checked(R.T_BtnQueryPublishCaption))
                       ' Queued answer for the confirmation Publish shows before writing back.
                       h.Dialogs.Answer(DialogResult.OK)
                       Assert.True(h.Click(R.T_BtnQueryPublishCaption))
                       ' After publishing, nothing is pending, so the command is disabled again.
                       Assert.False(h.Enabled(R.T_BtnQueryPublishCaption))
                       ' The renamed task is the source's first topic under its central topic, so
                       ' the edit reached the open source map.
                       Assert.Equal("Remote task renamed", d_Src.CentralTopic.SubTopics()(1).Text)
                       ' Once the dashboard is scanned, an edit to a result alone is published too.
                       Find(q, "Remote task renamed").Text = "Remote task done"
                       h.Dialogs.Answer(DialogResult.OK)
                       Assert.True(h.Click(R.T_BtnQueryPublishCaption))
                       Assert.Equal("Remote task done", d_Src.CentralTopic.SubTopics()(1).Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub InsertPlacesTheStoredQueryPickedInTheBrowser()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The selected central topic is where the picked query is inserted.
                       h.Select(h.Central)
                       ' Expanding all nodes first lets the search reach nested entries; the first
                       ' node carrying a Tag is the one picked.
                       h.Dialogs.Answer(Sub(f)
                                            Dim b As frmQueryBrowser = CType(f, frmQueryBrowser)
                                            b.tvQueries.ExpandAll()
                                            ClickNode(b.tvQueries, Nodes(b.tvQueries.Nodes).First(Function(n) n.Tag IsNot Nothing))
                                            b.btnInsert.PerformClick()
                                        End Sub)
                       Assert.True(h.Click(R.T_BtnQueryInsertCaption))
                       Dim q As Topic = h.Central.SubTopics()(1)
                       ' The first stored query found that way has this title and where clause;
                       ' the new topic becomes the central topic's first child.
                       Assert.Equal("Open actions", q.Text)
                       Assert.Equal(BusinessTopics.T_btQuery, q.BusinessTopic.BusinessTypeUri)
                       Assert.Equal("(vco_percent between 0 and 99)", BusinessTopics.f_ReadBTWhereClause(q))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub NewQueryFromTheBrowserIsSavedOnceItsSqlIsValid()
        UI.Run(Sub()
                   Using h As New Host()
                       h.Select(h.Central)
                       ' The browser's steps run through Later, so the editor opened by New is a
                       ' separate modal handled by the next queued answer; Close then ends the
                       ' browser.
                       h.Dialogs.Answer(Sub(f)
                                            Later(f, Sub()
                                                         CType(f, frmQueryBrowser).btnNew.PerformClick()
                                                         CType(f, frmQueryBrowser).btnClose.PerformClick()
                                                     End Sub)
                                        End Sub)
                       ' The first where clause lacks its closing bracket, so the first save is
                       ' refused with an unbalanced-brackets message; the corrected clause then
                       ' saves.
                       h.Dialogs.Answer(Sub(f)
                                            Dim e As frmQueryEditor = CType(f, frmQueryEditor)
                                            e.txtTitle.Text = "Late"
                                            e.txtWhere.Text = "(vco_percent < 100"
                                            Later(f, Sub()
                                                         e.btnSave.PerformClick()
                                                         e.txtWhere.Text = "(vco_percent < 100)"
                                                         e.btnSave.PerformClick()
                                                     End Sub)
                                        End Sub)
                       h.Click(R.T_BtnQueryInsertCaption)
                       ' Seen records each message text shown, which proves the refusal happened
                       ' before the valid save.
                       Assert.Contains(h.Dialogs.Seen, Function(s) s.Contains("unbalanced brackets"))
                       Dim q As Topic = h.Central.SubTopics()(1)
                       Assert.Equal("Late", q.Text)
                       Assert.Equal("(vco_percent < 100)", BusinessTopics.f_ReadBTWhereClause(q))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub EditQueryMakesATopicAQueryWithTheEditorsClauses()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.Central.AddSubTopic("Plain")
                       ' Captures the title the editor opens with, to show it starts from the
                       ' topic's own text.
                       Dim s_Shown As String = ""
                       h.Select(t)
                       h.Dialogs.Answer(Sub(f)
                                            Dim e As frmQueryEditor = CType(f, frmQueryEditor)
                                            s_Shown = e.txtTitle.Text
                                            e.txtTitle.Text = "Mine"
                                            e.txtOrderby.Text = "vco_dtend"
                                            e.btnSave.PerformClick()
                                        End Sub)
                       ' Editing a plain topic and saving turns it into a query with the editor's
                       ' title and order clause.
                       Assert.True(Raise(h.Cmd(R.T_BtnQueryEditCaption)))
                       Assert.Equal("Plain", s_Shown)
                       Assert.Equal("Mine", t.Text)
                       Assert.Equal(BusinessTopics.T_btQuery, t.BusinessTopic.BusinessTypeUri)
                       Assert.Equal("vco_dtend", BusinessTopics.f_ReadBTOrderbyClause(t))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TestShowsTheQueryRowsInTheResultsWindow()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       Dim l As New List(Of String)
                       h.Select(q)
                       ' The Test button opens the results window as a further modal, answered
                       ' next; Cancel then closes the editor without saving.
                       h.Dialogs.Answer(Sub(f)
                                            Later(f, Sub()
                                                         CType(f, frmQueryEditor).tsBtnTest.PerformClick()
                                                         CType(f, frmQueryEditor).btnCancel.PerformClick()
                                                     End Sub)
                                        End Sub)
                       h.Dialogs.Answer(Sub(f)
                                            Dim r As frmQueryResults = CType(f, frmQueryResults)
                                            ' The grid is bound to a DataTable, so each row's
                                            ' vco_summary value is read straight from it.
                                            For Each o_Row As DataRow In CType(r.gridResults.DataSource, DataTable).Rows
                                                l.Add(CStr(o_Row("vco_summary")))
                                            Next
                                            r.Close()
                                        End Sub)
                       Raise(h.Cmd(R.T_BtnQueryEditCaption))
                       Assert.Contains("Local task", l)
                       Assert.Contains("Remote task", l)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub CopyThenPasteCarriesAQueryToAnotherQueryTopic()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The order clause is set as well, so the paste can be checked to carry it
                       ' too.
                       Dim q As Topic = NewQuery(h, "Tasks", Tasks, "SD_NAME")
                       Dim q2 As Topic = NewQuery(h, "Other", "")
                       h.Select(q)
                       Assert.True(Raise(TypeCmd(h, R.T_QBT_CopyCaption)))
                       ' The copied clipboard text must contain the where clause.
                       Assert.Contains(Tasks, Clipboard.GetText())
                       h.Select(q2)
                       Assert.True(Raise(TypeCmd(h, R.T_QBT_PasteCaption)))
                       ' Paste overwrites the target's title along with both clauses.
                       Assert.Equal("Tasks", q2.Text)
                       Assert.Equal(Tasks, BusinessTopics.f_ReadBTWhereClause(q2))
                       Assert.Equal("SD_NAME", BusinessTopics.f_ReadBTOrderbyClause(q2))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ClearRemovesTheQueryAndKeepsItsTextInTheNotes()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = NewQuery(h, "Tasks", Tasks)
                       h.Select(q)
                       ' Cancelling the confirmation leaves the query untouched, as the next
                       ' assertion checks.
                       h.Dialogs.Answer(DialogResult.Cancel)
                       Raise(TypeCmd(h, R.T_QBT_ClearCaption))
                       Assert.Equal(Tasks, BusinessTopics.f_ReadBTWhereClause(q))
                       ' Two prompts follow when clearing goes ahead; OK and Yes answer them in
                       ' order.
                       h.Dialogs.Answer(DialogResult.OK)
                       h.Dialogs.Answer(DialogResult.Yes)
                       Assert.True(Raise(TypeCmd(h, R.T_QBT_ClearCaption)))
                       ' An empty type URI shows the business type is gone, while the notes keep
                       ' the query text.
                       Assert.Equal("", q.BusinessTopic.BusinessTypeUri)
                       Assert.Contains(Tasks, q.Notes.Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PackHidesTheQuerySubtopicsAndUnpackRestoresThem()
        UI.Run(Sub()
                   Using h As New Host()
                       ' Refreshed results as well: restoring them is no edit to publish.
                       Dim q As Topic = Dashboard(h)
                       ' Results from a refresh are present too, plus hand-made subtopics, so
                       ' packing must keep both kinds.
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       q.AddSubTopic("One").AddSubTopic("Two")
                       q.AddSubTopic("Three")
                       ' Snapshot of every text below the query, compared after unpacking.
                       Dim l As List(Of String) = Texts(q)
                       h.Select(q)
                       Dim c As Command = TypeCmd(h, R.T_QBT_PackUnpackCaption)
                       Dim b_Packed As Boolean
                       ' The first run packs: all subtopics are hidden from the topic.
                       Raise(c)
                       Assert.Equal(0, q.SubTopics.Count)
                       ' The returned flag is True on the call that unpacks and False on the one
                       ' that packs again, so it reflects the state the command found.
                       Raise(c, b_Packed)
                       Assert.True(b_Packed)
                       Assert.Equal(l, Texts(q))
                       ' Restoring the results counts as no edit, so Publish stays disabled.
                       Assert.False(h.Enabled(R.T_BtnQueryPublishCaption))
                       Raise(c, b_Packed)
                       Assert.False(b_Packed)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub BusinessTypeRefreshRunsTheQueryTree()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       ' Raises the business type's own refresh for one topic, bypassing the
                       ' ribbon, and the linked map's task must still arrive.
                       h.App.BusinessTypeRegistry(1).RaiseRefresh(h.Doc, q)
                       Assert.Contains("Remote task", Texts(q))
                   End Using
               End Sub)
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub AssemblyWrapsTheWhereInTheItemSetKeepsAdvancedSqlAndReplacesTheMeTokens()
        UI.Run(Sub()
                   Using h As New Host(False)
                       ' Assembly is tested directly on the global database object, with no map
                       ' involved.
                       Dim db As clsDatabase = ConnectFunctions.o_G.Database
                       ' A blank select list comes back as "*" through the ByRef argument.
                       Dim s_Select As String = " ", s_Where As String = "x=1", s_Order As String = "y", s_Adv As String = ""
                       ' The where clause goes inside the inner item-set query, which picks vco_pk
                       ' and ast_id as ast_idm and is joined back on vco_pk; the order clause
                       ' becomes the outer ORDER BY.
                       Assert.Equal("SELECT * FROM (v1 INNER JOIN (SELECT vco_pk, ast_id AS ast_idm FROM v1  WHERE x=1) USING (vco_pk)) ORDER BY y;",
                                    db.f_AssembleQuery(clsDatabase.enumQueryClass.qcs_Full, s_Select, s_Where, s_Order, s_Adv))
                       Assert.Equal("*", s_Select)
                       s_Where = "" : s_Order = ""
                       ' With empty where and order clauses the inner query just ends after "FROM
                       ' v1 " and no ORDER BY is added.
                       Assert.Equal("SELECT * FROM (v1 INNER JOIN (SELECT vco_pk, ast_id AS ast_idm FROM v1 ) USING (vco_pk));",
                                    db.f_AssembleQuery(clsDatabase.enumQueryClass.qcs_Test, s_Select, s_Where, s_Order, s_Adv))
                       ' Advanced SQL runs as written; its ORDER BY tail becomes the grouping clause.
                       s_Adv = "select * from v1 order by SD_NAME"
                       ' Advanced SQL is returned unchanged, while the text after its "order by"
                       ' comes back in the order argument with its leading space.
                       Assert.Equal(s_Adv, db.f_AssembleQuery(clsDatabase.enumQueryClass.qcs_Full, s_Select, s_Where, s_Order, s_Adv))
                       Assert.Equal(" SD_NAME", s_Order)
                       ' Quoted me-tokens become the user's name as an SQL literal; other text stays.
                       ConnectFunctions.o_G.Options.MyName = "O'Brien"
                       s_Adv = "select 1 where 'Me' = 'MyName' and Meeting = 'Me '"
                       ' Only the exact quoted tokens 'Me' and 'MyName' are replaced; the bare
                       ' word Meeting and the quoted 'Me ' with its trailing space stay as
                       ' written.
                       Assert.Equal("select 1 where 'O''Brien' = 'O''Brien' and Meeting = 'Me '",
                                    db.f_AssembleQuery(clsDatabase.enumQueryClass.qcs_Full, s_Select, s_Where, s_Order, s_Adv))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AQueryForMeFindsTheTasksAssignedToMe()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The dashboard's query here selects by an assigned resource named 'Me'
                       ' instead of by summary.
                       Dim q As Topic = Dashboard(h, "(ast_type = 120) and (ast_raw = 1) and (ast_name = 'Me')")
                       h.AddTask("Mine").Task.Resources = "Me"
                       h.AddTask("Theirs").Task.Resources = "Bob"
                       ' Save so the two new tasks reach the file the refresh reads.
                       h.Doc.Save()
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       Assert.Contains("Mine", Texts(q))
                       ' Only the task assigned to Me is returned, not the one assigned to another
                       ' resource.
                       Assert.DoesNotContain("Theirs", Texts(q))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub UpperCaseOrderByColumnsBecomeGroupingLevels()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       ' The same columns are ordered in both queries; only the upper-case column
                       ' in the first makes a grouping level.
                       BusinessTopics.p_WriteBTOrderbyClause(q, "VCO_PERCENT, vco_summary")
                       Dim q2 As Topic = NewQuery(h, "Flat", Tasks, "vco_percent, vco_summary")
                       ' The third argument gives this task 50 percent, against 0 for the other
                       ' two.
                       h.AddTask("Half task", Nothing, 50)
                       h.Doc.Save()
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       ' Grouped: a level per percentage, the tasks below; flat: the tasks at once.
                       Dim l_Groups As List(Of Topic) = q.SubTopics()(1).SubTopics.Cast(Of Topic).ToList()
                       Assert.Equal(2, l_Groups.Count)
                       Assert.Equal({"Local task", "Remote task"}, Texts(l_Groups(0)))
                       Assert.Equal({"Half task"}, Texts(l_Groups(1)))
                       ' The flat query lists all three under its container, ordered by percent
                       ' and then summary.
                       Assert.Equal({"Local task", "Remote task", "Half task"}, Texts(q2.SubTopics()(1)))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RefreshRefusesAnUnsavedMapAndReportsMissingOrFailingQueries()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = NewQuery(h, "Tasks", Tasks)
                       ' Baseline of messages already seen, so only this test's three messages are
                       ' compared.
                       Dim n As Integer = h.Dialogs.Seen.Count
                       ' The map was never saved, so the refresh is refused and the query stays
                       ' empty.
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       Assert.Equal(0, q.SubTopics.Count)
                       ' An unknown column makes the query fail once the map is saved; the error
                       ' names the column.
                       BusinessTopics.p_WriteBTWhereClause(q, "no_such_column = 1")
                       h.Doc.SaveAs(Path.Combine(Path.GetTempPath(), "qt" & Guid.NewGuid.ToString("N") & ".mmap"))
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       ' With the type detached no query is left, which gives the third message.
                       BusinessTopics.p_DetachQueryBusinessType(q)
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       Dim l As List(Of String) = h.Dialogs.Seen.Skip(n).ToList()
                       Assert.Equal(3, l.Count)
                       Assert.Contains("must be saved first", l(0))
                       Assert.Contains("no_such_column", l(1))
                       Assert.Contains("No executable queries", l(2))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RefreshSkipsInactiveAndExcludedQueriesAndRunsFloatingAndPackedOnes()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       ' A query whose active flag is off is skipped.
                       BusinessTopics.p_WriteBTActiveFlag(q, False)
                       Dim x As Topic = h.Central.AddSubTopic("Excluded")
                       ' The blocking icon on the parent excludes every query under it.
                       x.Icons.AddStockIcon(Utilities.f_StockIconURNtoCode(R.T_IconBlockingSig))
                       BusinessTopics.p_AttachQueryBusinessType(x.AddSubTopic("Under excluded"))
                       ' A floating topic made into a query is still run.
                       Dim m_Float As Topic = h.Doc.FloatingTopics.Add("Floating")
                       BusinessTopics.p_AttachQueryBusinessType(m_Float)
                       Dim m_Packed As Topic = NewQuery(h, "Packed", Tasks)
                       m_Packed.AddSubTopic("Kept")
                       ' A packed query still runs; its hidden child survives alongside the new
                       ' results.
                       BusinessTopics.p_QueryPack(m_Packed)
                       h.Doc.Save()
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       Assert.Equal(0, q.SubTopics.Count)
                       Assert.Equal(0, x.SubTopics()(1).SubTopics.Count)
                       Assert.Contains("Remote task", Texts(m_Float))
                       Assert.Contains("Kept", Texts(m_Packed))
                       Assert.Contains("Remote task", Texts(m_Packed))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PublishAsksFirstAndARefreshPublishesThePendingEditsOfItsOwnMap()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = Dashboard(h)
                       h.Click(R.T_BtnQueryRefreshAllCaption)
                       ' Changing a result's completion is a pending edit to publish.
                       Find(q, "Remote task").Task.Complete = 50
                       ' Declining the confirmation leaves the edit pending, so Publish stays
                       ' enabled.
                       h.Dialogs.Answer(DialogResult.Cancel)
                       h.Click(R.T_BtnQueryPublishCaption)
                       Assert.True(h.Enabled(R.T_BtnQueryPublishCaption))
                       ' The refresh of a dashboard that is not the active map still publishes its
                       ' edits first, without asking.
                       h.App.Documents.Add()
                       h.App.BusinessTypeRegistry(1).RaiseRefresh(h.Doc, q)
                       h.Doc.Activate()
                       Assert.False(h.Enabled(R.T_BtnQueryPublishCaption))
                       ' Reopening the source shows the 50 percent written into its first task.
                       Assert.Equal(50, h.App.Documents.Open(s_Src).CentralTopic.SubTopics()(1).Task.Complete)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SaveRefusesAQueryWithoutTitleWithBothKindsOfSqlOrWithUnbalancedBrackets()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim q As Topic = NewQuery(h, "Tasks", Tasks)
                       ' Messages are read from one past the current count, so the title refusal
                       ' is expected as the first entry compared.
                       Dim n As Integer = h.Dialogs.Seen.Count + 1
                       h.Select(q)
                       h.Dialogs.Answer(Sub(f)
                                            Dim e As frmQueryEditor = CType(f, frmQueryEditor)
                                            ' Each refused save shows a message answered by one of
                                            ' the queued OKs; Cancel then asks to save changes,
                                            ' answered No, so the query is left as it was.
                                            Later(f, Sub()
                                                         ' A title of one space is refused as no title.
                                                         e.txtTitle.Text = " "
                                                         e.btnSave.PerformClick()
                                                         e.txtTitle.Text = "Tasks"
                                                         ' A where clause and advanced SQL together are
                                                         ' refused.
                                                         e.txtAdvSQL.Text = "select * from v1"
                                                         e.btnSave.PerformClick()
                                                         e.txtAdvSQL.Text = ""
                                                         ' This clause has one bracket of each kind, yet the
                                                         ' closing one comes first, so it still counts as
                                                         ' unbalanced.
                                                         e.txtWhere.Text = "vco_percent < 100) and (vco_percent > 0"
                                                         e.btnSave.PerformClick()
                                                         e.btnCancel.PerformClick()
                                                     End Sub)
                                        End Sub)
                       h.Dialogs.Answer(DialogResult.OK)
                       h.Dialogs.Answer(DialogResult.OK)
                       h.Dialogs.Answer(DialogResult.OK)
                       h.Dialogs.Answer(DialogResult.No)
                       Raise(h.Cmd(R.T_BtnQueryEditCaption))
                       Dim l As List(Of String) = h.Dialogs.Seen.Skip(n).ToList()
                       Assert.Contains("Query has no title", l(0))
                       Assert.Contains("Both standard and advanced", l(1))
                       Assert.Contains("unbalanced brackets", l(2))
                       Assert.Contains("Save changes to query?", l(3))
                       Assert.Equal(Tasks, BusinessTopics.f_ReadBTWhereClause(q))
                       Assert.Equal(BusinessTopics.T_btQuery, q.BusinessTopic.BusinessTypeUri)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PasteIsOfferedOnlyForQueryTextWithATitleAndAnActiveFlag()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The where clause spans two lines, so paste must bring back the line
                       ' break.
                       Dim q As Topic = NewQuery(h, "Tasks", "a = 1" & vbCrLf & "and b = 2")
                       h.Select(q)
                       Dim c As Command = TypeCmd(h, R.T_QBT_PasteCaption)
                       ' Plain SQL is no copied query, so paste reports False.
                       Clipboard.SetText("select * from v1")
                       Assert.False(Raise(c))
                       Raise(TypeCmd(h, R.T_QBT_CopyCaption))
                       Dim s_Copy As String = Clipboard.GetText()
                       ' A copy whose title is replaced by a space is refused.
                       Clipboard.SetText(s_Copy.Replace("Tasks", " "))
                       Assert.False(Raise(c))
                       ' Replacing "True" with "yes" in the copy makes it refused, as the test's
                       ' name ties this text to the active flag.
                       Clipboard.SetText(s_Copy.Replace("True", "yes"))
                       Assert.False(Raise(c))
                       ' With a real title the copy is accepted, and both title and multi-line
                       ' where clause land on the query.
                       Clipboard.SetText(s_Copy.Replace("Tasks", "Copied"))
                       Assert.True(Raise(c))
                       Assert.Equal("Copied", q.Text)
                       Assert.Equal("a = 1" & vbCrLf & "and b = 2", BusinessTopics.f_ReadBTWhereClause(q))
                   End Using
               End Sub)
    End Sub

#End Region

End Class
