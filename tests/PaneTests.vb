Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>The task pane: the activity editor's fields and buttons, the dashboard page, close.</summary>
Public Class PaneTests

    ''' <summary>Selects the topic and clicks the ribbon Edit command; the host then shows the window the pane holds.</summary>
    Private Shared Function OpenPane(ByVal h As Host, ByVal m_Topic As Topic) As frmRMPane
        h.Select(m_Topic)
        ' Click must return True, meaning the Edit command ran.
        Assert.True(h.Click(R.T_BtnActivityEditCaption))
        Dim f As frmRMPane = h.Pane()
        ' The form is shown so its controls are visible; Control.Focus, which TypeAndLeave relies
        ' on, cannot move focus to hidden controls.
        f.Show()
        Return f
    End Function

    ''' <summary>Chooses the combo item whose value is given, as the user picks it from the list.</summary>
    Private Shared Sub Pick(ByVal o_Combo As ComboBox, ByVal s_Value As String)
        For i As Integer = 0 To o_Combo.Items.Count - 1
            ' The match is on clsTaskCBOItem.ValueText, not on the displayed text. Setting
            ' SelectedIndex raises the combo's selection event the pane reacts to, and an empty
            ' value picks an item too, as the "" picks below do.
            If CType(o_Combo.Items(i), clsTaskCBOItem).ValueText = s_Value Then o_Combo.SelectedIndex = i : Return
        Next
        ' The combo's name is in the message, so a failing test shows which list lacked the value.
        Throw New Exception(o_Combo.Name & " has no item " & s_Value)
    End Sub

    Private Shared Function Shown(ByVal o_Combo As ComboBox) As String
        ' No selection reads as "", the same as an item whose value is "".
        Return If(o_Combo.SelectedIndex < 0, "", CType(o_Combo.SelectedItem, clsTaskCBOItem).ValueText)
    End Function

    ''' <summary>Types into a text box and leaves it for the next control, as the user tabs on.</summary>
    Private Shared Sub TypeAndLeave(ByVal o_Text As TextBox, ByVal s_Text As String, ByVal o_Next As System.Windows.Forms.Control)
        o_Text.Focus()
        o_Text.Text = s_Text
        o_Next.Focus()
        ' The change is expected to be committed when the box loses focus, so this waits a bounded
        ' time for that before the caller checks the topic.
        Dialogs.WaitFor(Function() Not o_Text.Focused, 500)
    End Sub

    ''' <summary>The topic's type, committed, deadline and excluded state as the add-in reads them back.</summary>
    Private Shared Function Marks(ByVal m_Topic As Topic) As String
        Dim l As New List(Of Topic) From {m_Topic}
        Dim b1, b2 As Boolean, e_Type As clsVCO.enumVCOType, e_Committed As TriState, i_Deadline, i_Blocking As Integer
        ' Each reader gets a one-topic list. The two Boolean outputs are overwritten by each call
        ' and ignored; only the last argument is used.
        ConnectFunctions.o_E.ReadVCOType(l, b1, b2, e_Type)
        ConnectFunctions.o_E.ReadCommitted(l, b1, b2, e_Committed)
        ConnectFunctions.o_E.ReadDeadline(l, b1, b2, i_Deadline)
        ConnectFunctions.o_E.ReadBlocking(l, b1, b2, i_Blocking)
        ' The result reads, for example, "vct_Project True 1 1": enum and TriState names, then the
        ' two integers.
        Return String.Format("{0} {1} {2} {3}", e_Type, e_Committed, i_Deadline, i_Blocking)
    End Function

    Private Shared Function RM3(ByVal m_Topic As Topic, ByVal s_Name As String) As String
        ' Returns "" when the RM3 namespace or the attribute is absent, so tests can check a
        ' removal by comparing with "".
        If Not m_Topic.HasAttributesNamespace(clsMapReader.T_XmlNS_RM3) OrElse Not m_Topic.Attributes(clsMapReader.T_XmlNS_RM3).HasAttribute(s_Name) Then Return ""
        Return m_Topic.Attributes(clsMapReader.T_XmlNS_RM3).GetAttributeValue(s_Name)
    End Function

    ''' <summary>
    ''' A saved map with "Local task", a link to a saved and closed map holding "Remote task", and a
    ''' query topic for tasks whose results go to the task pane (chosen in the ribbon's destination
    ''' combo as the user does); then the user clicks Refresh All.
    ''' </summary>
    Private Shared Sub DashboardMap(ByVal h As Host)
        ' Both maps go to My Documents under GUID names so runs never collide.
        Dim s_Dir As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim d_Source As Document = h.App.Documents.Add()
        ' Setting Complete to 0 gives the remote topic task data before the map is saved.
        d_Source.CentralTopic.AddSubTopic("Remote task").Task.Complete = 0
        d_Source.SaveAs(Path.Combine(s_Dir, "source" & Guid.NewGuid.ToString("N") & ".mmap"))
        ' The source is closed, so the dashboard has to reach "Remote task" through the link
        ' alone.
        d_Source.Close()
        ' Adding the source made it the active document; this puts the test map back in front.
        h.Doc.Activate()
        h.AddTask("Local task")
        h.Central.AddSubTopic("Link").Hyperlinks.AddHyperlink(d_Source.FullName)
        Dim q As Topic = h.Central.AddSubTopic("Tasks")
        BusinessTopics.p_AttachQueryBusinessType(q)
        ' The like pattern matches any summary containing "task", so both "Local task" and "Remote
        ' task" match, as does "Second task" later.
        BusinessTopics.p_WriteBTWhereClause(q, "vco_summary like '%task%'")
        h.Doc.SaveAs(Path.Combine(s_Dir, "pane" & Guid.NewGuid.ToString("N") & ".mmap"))
        ' Finds the ribbon control bound to the destination command by walking every group of the
        ' single tab; Single throws if there is more than one tab.
        Dim c As Mindjet.MindManager.Interop.Control = h.App.Ribbon.Tabs.Cast(Of RibbonTab).Single().Groups.Cast(Of RibbonGroup) _
            .SelectMany(Function(g) g.GroupControls.Cast(Of Mindjet.MindManager.Interop.Control)).First(Function(x) x.Command Is h.Cmd(R.T_CboDestinationCaption))
        h.Enabled(R.T_CboDestinationCaption)
        ' The task-pane destination is chosen by its display string. Clicking the command then
        ' applies it, and Refresh All runs the query into the pane.
        c.CurrentSelection = c.FindItem(Utilities.f_DashDestinationToString(Utilities.enumDashDestination.dde_Taskpane))
        Assert.True(h.Click(R.T_CboDestinationCaption))
        Assert.True(h.Click(R.T_BtnQueryRefreshAllCaption))
    End Sub

    ''' <summary>What a control hears when the user acts on it (the protected On... method Windows calls).</summary>
    Private Shared Sub Fire(ByVal o_Control As System.Windows.Forms.Control, ByVal s_On As String, ByVal e As EventArgs)
        ' Looks up a non-public instance method named s_On taking exactly e's runtime type, so
        ' "OnKeyUp" needs a KeyEventArgs. If nothing matches, GetMethod returns Nothing and the
        ' call fails.
        o_Control.GetType().GetMethod(s_On, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(o_Control, New Object() {e})
    End Sub

    ''' <summary>The user puts the caret at a position with an arrow key (its key-up is what the box hears).</summary>
    Private Shared Sub Caret(ByVal o_Text As TextBox, ByVal i_Position As Integer)
        ' A zero-length selection places the caret, and the key-up makes the box act on the new
        ' position.
        o_Text.Select(i_Position, 0)
        Fire(o_Text, "OnKeyUp", New KeyEventArgs(Keys.Right))
    End Sub

    <Fact>
    Public Sub TypeCommittedDeadlineAndExcludedCombosMarkTheTopic()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       Dim f = OpenPane(h, t)
                       Assert.Equal(clsRMPane.enumTaskPanePage.tpp_ActivityEditor, f.ActivePage)
                       ' A new task opens on the activity editor with type value "2", which reads
                       ' back as vct_Action below.
                       Assert.Equal("2", Shown(f.cboVCOType))
                       Pick(f.cboVCOType, "4")
                       Pick(f.cboCommitted, "-1")
                       Pick(f.cboDeadline, "1")
                       Pick(f.cboBlocking, "1")
                       ' Value "4" reads as vct_Project, committed "-1" as True, and deadline and
                       ' blocking "1" as 1.
                       Assert.Equal("vct_Project True 1 1", Marks(t))
                       Pick(f.cboCommitted, "0")
                       Pick(f.cboDeadline, "0")
                       Pick(f.cboBlocking, "0")
                       Pick(f.cboVCOType, "2")
                       ' Committed "0" reads as False, and deadline and blocking "0" read as 0.
                       Assert.Equal("vct_Action False 0 0", Marks(t))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub PriorityAndProgressCombosSetTheTask()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       Dim f = OpenPane(h, t)
                       ' A fresh task at 0% shows TaskCompleteIcon_0.
                       Assert.Equal("TaskCompleteIcon_0", Shown(f.cboPercent))
                       Pick(f.cboPriority, "TaskPriorityIcon_2")
                       Pick(f.cboPercent, "TaskCompleteIcon_4")
                       Assert.Equal(MmTaskPriority.mmTaskPriority2, t.Task.Priority)
                       ' TaskCompleteIcon_4 sets 50%.
                       Assert.Equal(50, t.Task.Complete)
                       Pick(f.cboPriority, "")
                       Pick(f.cboPercent, "")
                       Assert.Equal(MmTaskPriority.mmTaskPriorityNone, t.Task.Priority)
                       ' The empty items clear the task: no priority, and Complete becomes -1.
                       Assert.Equal(-1, t.Task.Complete)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DatePickersAndStartPresetSetTheDates()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       Dim f = OpenPane(h, t)
                       ' The notice combo stays disabled until the due date is set.
                       Assert.False(f.cboDueDateNotice.Enabled)
                       ' Checked is set before Value so the picker holds a date when its value
                       ' changes.
                       f.dtpDueDate.Checked = True
                       f.dtpDueDate.Value = #3/20/2027#
                       Assert.Equal(#3/20/2027#, t.Task.DueDate.Date)
                       Assert.True(f.cboDueDateNotice.Enabled)
                       f.dtpStartDate.Checked = True
                       f.dtpStartDate.Value = #3/1/2027#
                       Assert.Equal(#3/1/2027#, t.Task.StartDate.Date)
                       Assert.Equal(#3/20/2027#, t.Task.DueDate.Date)
                       Pick(f.cboDueDateNotice, CInt(Utilities.enumDueDateNotice.ddn_1Week).ToString)
                       ' The one-week preset moves the start date to seven days before the due
                       ' date.
                       Assert.Equal(#3/13/2027#, t.Task.StartDate.Date)
                       ' The preset is an action, not a stored state, so the combo returns to no
                       ' selection after use.
                       Assert.Equal(-1, f.cboDueDateNotice.SelectedIndex)
                       ' A start date for two tasks keeps each one's own due date, or none.
                       Dim u As Topic = h.AddTask("Book hotel")
                       h.Select(t)
                       h.Doc.Selection.Add(u)
                       ' With both tasks selected, the new start date goes to each of them.
                       f.dtpStartDate.Value = #3/2/2027#
                       Assert.Equal(#3/2/2027#, u.Task.StartDate.Date)
                       Assert.Equal(#3/20/2027#, t.Task.DueDate.Date)
                       ' The second task had no due date and still has none; the first keeps its
                       ' own.
                       Assert.False(u.Task.HasDueDate)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RepeatPeriodAndIntervalMakeTheTaskRepeat()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Water plants")
                       Dim f = OpenPane(h, t)
                       Pick(f.cboRTInterval, CInt(Utilities.enumRecurringTaskInterval.rti_DaysFromDue).ToString)
                       ' Choosing days-from-due fills in a period of 1.
                       Assert.Equal(1D, f.numRTPeriod.Value)
                       f.numRTPeriod.Value = 3
                       Assert.Equal("3", RM3(t, clsMapReader.T_XmlAN_CARTPeriod))
                       Assert.Equal(CInt(Utilities.enumRecurringTaskInterval.rti_DaysFromDue).ToString, RM3(t, clsMapReader.T_XmlAN_CARTInterval))
                       ' Making the task repeat sets its due date to today.
                       Assert.Equal(Date.Today, t.Task.DueDate.Date)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ResourcesTypedOrAddedFromTheDictionaryGoToTheTask()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       Dim f = OpenPane(h, t)
                       TypeAndLeave(f.txtResources, "Bob", f.cboResources)
                       ' Leaving the box writes the typed text to the task's resources.
                       Assert.Equal("Bob", t.Task.Resources)
                       f.cboResources.Text = "Ann"
                       f.btnAddResource.PerformClick()
                       ' Add appends the combo text after ", " and adds the name to the resources
                       ' dictionary.
                       Assert.Equal("Bob, Ann", t.Task.Resources)
                       Assert.True(ConnectFunctions.o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources).Names.Contains("Ann"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ContextsAndAreasBecomeTextLabels()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       ' A label shown before the map has the add-in's markers.
                       t.TextLabels.AddTextLabel("Misc")
                       Dim f = OpenPane(h, t)
                       TypeAndLeave(f.txtContexts, "Phone", f.cboContexts)
                       f.cboAreas.Text = "In Tray"
                       ' Add puts the combo's text on the topic as an area label.
                       f.btnAddArea.PerformClick()
                       Assert.True(t.TextLabels.ContainsTextLabel("Phone"))
                       Assert.True(t.TextLabels.ContainsTextLabel("In Tray"))
                       TypeAndLeave(f.txtContexts, "", f.cboContexts)
                       ' Clearing the contexts box removes only the context label; the area label
                       ' stays.
                       Assert.False(t.TextLabels.ContainsTextLabel("Phone"))
                       Assert.True(t.TextLabels.ContainsTextLabel("In Tray"))
                       ' "In Tray" appears exactly once in the map's areas marker group.
                       Assert.Single(h.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).Single(Function(g) g.Name = R.T_AssetNameAreas).Cast(Of MapMarker).Where(Function(m) m.Label = "In Tray"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ToolstripFinishClearAddAndInsertButtons()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       Dim f = OpenPane(h, t)
                       f.btnAdd.PerformClick()
                       ' The new topic appears only after idle, so the count would still be 1
                       ' without this call.
                       h.Idle()
                       Assert.Equal(2, h.Central.SubTopics.Count)
                       ' Add puts a sibling after the selected task, with Complete 0.
                       Dim t_Added As Topic = h.Central.SubTopics.Item(2)
                       Assert.Equal(0, t_Added.Task.Complete)
                       f.btnInsert.PerformClick()
                       h.Idle()
                       ' Insert adds a subtopic under the newly added task.
                       Assert.Equal(1, t_Added.SubTopics.Count)
                       h.Select(t)
                       f.btnFinish.PerformClick()
                       ' Finish sets the selected task to 100%.
                       Assert.Equal(100, t.Task.Complete)
                       h.Select(t_Added.SubTopics.Item(1))
                       f.btnCancel.PerformClick()
                       ' Cancel sets Complete to -1 on the selected subtopic.
                       Assert.Equal(-1, t_Added.SubTopics.Item(1).Task.Complete)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DashboardShowsResultsJumpsToTheSourceRefreshesAndClears()
        UI.Run(Sub()
                   Using h As New Host()
                       DashboardMap(h)
                       Dim f As frmRMPane = h.Pane()
                       f.Show()
                       ' Refresh All with the task-pane destination switches the pane to its
                       ' dashboard page.
                       Assert.Equal(clsRMPane.enumTaskPanePage.tpp_Dashboard, f.ActivePage)
                       ' The root node carries the query topic's text, and its children are the
                       ' matching tasks.
                       Assert.Equal("Tasks", f.treeviewDash.Nodes(0).Text)
                       Dim l_Nodes = f.treeviewDash.Nodes(0).Nodes.Cast(Of TreeNode).ToList()
                       ' The order is not checked, so the texts are sorted before comparing.
                       Assert.Equal({"Local task", "Remote task"}, l_Nodes.Select(Function(n) n.Text).OrderBy(Function(x) x))
                       f.treeviewDash.ExpandAll()
                       ClickNode(f.treeviewDash, l_Nodes.Single(Function(n) n.Text = "Remote task"))
                       ' Choosing the remote result opens its map and selects the task there.
                       Assert.NotSame(h.Doc, h.App.ActiveDocument)
                       Assert.Equal("Remote task", h.App.ActiveDocument.Selection.PrimaryTopic.Text)
                       h.Doc.Activate()
                       h.AddTask("Second task")
                       Assert.True(f.btnRefresh.Enabled)
                       f.btnRefresh.PerformClick()
                       ' Refresh reruns the query, now finding three tasks.
                       Assert.Equal(3, f.treeviewDash.Nodes(0).Nodes.Count)
                       Assert.True(f.btnClear.Enabled)
                       f.btnClear.PerformClick()
                       Assert.Equal(0, f.treeviewDash.Nodes.Count)
                       Assert.False(f.btnClear.Enabled)
                       ' Clear empties the tree and disables both Clear and Refresh.
                       Assert.False(f.btnRefresh.Enabled)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub CloseButtonRemovesThePane()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim f = OpenPane(h, h.AddTask("Plan trip"))
                       ' The Edit command shows as checked while the pane is open and unchecked
                       ' after Close.
                       Assert.True(h.Checked(R.T_BtnActivityEditCaption))
                       f.btnClose.PerformClick()
                       Assert.Equal(0, h.App.TaskPanes.Count)
                       Assert.False(h.Checked(R.T_BtnActivityEditCaption))
                   End Using
               End Sub)
    End Sub

    ' ---- Rules the pane rests on ----

    <Fact>
    Public Sub FieldsFollowTheSelectionAndMapEditsWithoutWritingBackAndEmptyWhenTheMapCloses()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The third argument sets the first task's completion, which reads back as
                       ' 50 below.
                       Dim t1 As Topic = h.AddTask("A", , 50), t2 As Topic = h.AddTask("B")
                       t1.Task.Priority = MmTaskPriority.mmTaskPriority3
                       t1.Task.Resources = "Bob"
                       Dim f = OpenPane(h, t1)
                       ' 50% shows as TaskCompleteIcon_4.
                       Assert.Equal("TaskCompleteIcon_4", Shown(f.cboPercent))
                       Assert.Equal("TaskPriorityIcon_3", Shown(f.cboPriority))
                       Assert.Equal("Bob", f.txtResources.Text)
                       h.Select(t2)
                       Assert.Equal("TaskCompleteIcon_0", Shown(f.cboPercent))
                       Assert.Equal("", Shown(f.cboPriority))
                       Assert.Equal("", f.txtResources.Text)
                       ' Switching selection loads the second task's empty fields without writing
                       ' them back over the first task.
                       Assert.Equal(50, t1.Task.Complete)
                       Assert.Equal(MmTaskPriority.mmTaskPriority3, t1.Task.Priority)
                       Assert.Equal("Bob", t1.Task.Resources)
                       t2.Task.Complete = 100
                       ' An edit made on the map reaches the pane: 100% shows as
                       ' TaskCompleteIcon_8.
                       Assert.Equal("TaskCompleteIcon_8", Shown(f.cboPercent))
                       h.Doc.Close()
                       Assert.False(f.cboPercent.Enabled)
                       Assert.False(f.txtResources.Enabled)
                       ' With the map closed, the fields and buttons are disabled.
                       Assert.False(f.btnFinish.Enabled)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub UncheckedDueDateIsRemovedMonthPresetsClampAndPrivateStartDatesKeepTheTaskStart()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       Dim f = OpenPane(h, t)
                       f.dtpDueDate.Checked = True
                       f.dtpDueDate.Value = #3/31/2027#
                       Pick(f.cboDueDateNotice, CInt(Utilities.enumDueDateNotice.ddn_1Month).ToString)
                       ' One month before a due date on the 31st is clamped to the last day of a
                       ' 28-day month.
                       Assert.Equal(#2/28/2027#, t.Task.StartDate.Date)
                       f.dtpDueDate.Checked = False
                       ' The handler is run directly after unchecking, since the assertions depend
                       ' on it having seen the unchecked picker.
                       Fire(f.dtpDueDate, "OnValueChanged", EventArgs.Empty)
                       ' An unchecked due date removes the due date from the task and disables the
                       ' notice combo.
                       Assert.False(t.Task.HasDueDate)
                       Assert.False(f.cboDueDateNotice.Enabled)
                       Dim o_Page As OptionPane = h.App.OptionPanes.Cast(Of OptionPane).Single()
                       Dim o_Options As frmOptions = CType(System.Windows.Forms.Control.FromHandle(New IntPtr(o_Page.hWnd)), frmOptions)
                       Try
                           o_Page.RaiseInitializeData()
                           ' Turning on private start dates through the options page's Initialize,
                           ' check and Submit cycle relabels the start field.
                           o_Options.chkPrivateStartDates.Checked = True
                           o_Page.RaiseSubmit()
                           Assert.Equal("Private start:", f.lblStartDate.Text)
                           f.dtpStartDate.Value = #4/2/2027#
                           ' The task's own start date is unchanged; the new date goes to the RM3
                           ' start attribute in DateStorageFormat.
                           Assert.Equal(#2/28/2027#, t.Task.StartDate.Date)
                           Assert.Equal(#4/2/2027#.ToString(ConnectFunctions.o_G.Options.DateStorageFormat), RM3(t, clsMapReader.T_XmlAN_CAStartDate))
                       Finally
                           ' The option is turned back off even if an assertion fails.
                           ConnectFunctions.o_G.Options.PrivateStartDates = False
                       End Try
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RepeatPeriodAloneRepeatsWeeklyFromDueAndNoIntervalStopsTheRepeat()
        UI.Run(Sub()
                   Using h As New Host()
                       ' A plain subtopic, not a task made by AddTask.
                       Dim t As Topic = h.Central.AddSubTopic("Water plants")
                       Dim f = OpenPane(h, t)
                       f.numRTPeriod.Value = 2
                       ' A period with no interval chosen selects weeks-from-due.
                       Assert.Equal(CInt(Utilities.enumRecurringTaskInterval.rti_WeeksFromDue).ToString, Shown(f.cboRTInterval))
                       Assert.Equal("2", RM3(t, clsMapReader.T_XmlAN_CARTPeriod))
                       Assert.Equal(CInt(Utilities.enumRecurringTaskInterval.rti_WeeksFromDue).ToString, RM3(t, clsMapReader.T_XmlAN_CARTInterval))
                       ' Making it repeat also makes the topic a task at 0%.
                       Assert.Equal(0, t.Task.Complete)
                       Pick(f.cboRTInterval, "0")
                       ' Interval "0" resets the period to 0 and removes both attributes.
                       Assert.Equal(0D, f.numRTPeriod.Value)
                       Assert.Equal("", RM3(t, clsMapReader.T_XmlAN_CARTPeriod))
                       Assert.Equal("", RM3(t, clsMapReader.T_XmlAN_CARTInterval))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RemoveIsOfferedForTheDictionaryEntryAtTheCaretAndTakesItOut()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       Dim f = OpenPane(h, t)
                       TypeAndLeave(f.txtResources, "Bob, Ann", f.cboResources)
                       ' After typing, "Ann" is among the combo's dictionary entries.
                       Assert.Contains("Ann", f.cboResources.Items.Cast(Of String))
                       Caret(f.txtResources, 0)
                       Assert.False(f.btnRemoveResource.Enabled)
                       Caret(f.txtResources, 6)
                       ' Remove is disabled with the caret at position 0 and enabled at position
                       ' 6, which falls inside "Ann" (characters 5 to 7 of "Bob, Ann").
                       Assert.True(f.btnRemoveResource.Enabled)
                       f.btnRemoveResource.PerformClick()
                       Assert.Equal("Bob", f.txtResources.Text)
                       ' Removing takes the entry out of both the box and the task.
                       Assert.Equal("Bob", t.Task.Resources)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub OnlyContextsGroupLabelsAndRM2CategoriesAreContextsAndTypedOnesJoinTheGroup()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Plan trip")
                       t.TextLabels.AddTextLabel("Misc")
                       Dim f = OpenPane(h, t)
                       ' "Misc" is not in the contexts group, so it is not shown as a context.
                       Assert.Equal("", f.txtContexts.Text)
                       TypeAndLeave(f.txtContexts, "Phone", f.cboContexts)
                       Dim o_Group As MapMarkerGroup = h.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).Single(Function(g) g.Name = R.T_AssetNameContexts)
                       ' A typed context is added to the map's contexts marker group.
                       Assert.Contains("Phone", o_Group.Cast(Of MapMarker).Select(Function(m) m.Label))
                       ' The unrelated label stays on the topic.
                       Assert.True(t.TextLabels.ContainsTextLabel("Misc"))
                       ' With RM2Compat the old "@" categories count too, and a write strips them.
                       Dim t2 As Topic = h.AddTask("Old")
                       ' The old hidden-categories attribute holds one "@" entry and one "^"
                       ' entry.
                       t2.Attributes(Commons.T_RM2_CustomAttrNS).SetAttributeValue(Commons.T_RM2_HidCatsAttr, "@Home;^Work")
                       ConnectFunctions.o_G.Options.RM2Compat = True
                       Try
                           h.Select(t2)
                           ' With RM2Compat on, the "@" entry shows as a context, without its "@".
                           Assert.Equal("Home", f.txtContexts.Text)
                           TypeAndLeave(f.txtContexts, "Phone", f.cboContexts)
                           ' Writing contexts strips the "@" entry from the old attribute and
                           ' keeps the "^" one.
                           Assert.Equal("^Work", t2.Attributes(Commons.T_RM2_CustomAttrNS).GetAttributeValue(Commons.T_RM2_HidCatsAttr))
                           Assert.True(t2.TextLabels.ContainsTextLabel("Phone"))
                       Finally
                           ' RM2Compat is switched back off even if an assertion fails.
                           ConnectFunctions.o_G.Options.RM2Compat = False
                       End Try
                       h.Select(t)
                       ' Returning to the first task shows its context again.
                       Assert.Equal("Phone", f.txtContexts.Text)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ToolstripButtonsFollowTheSelectionAndThePage()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Done", , 100)
                       Dim f = OpenPane(h, h.Central)
                       ' On the central topic, Add is disabled while Insert is enabled.
                       Assert.False(f.btnAdd.Enabled)
                       Assert.True(f.btnInsert.Enabled)
                       Assert.False(f.btnFinish.Enabled)
                       h.Select(t)
                       Assert.True(f.btnAdd.Enabled)
                       Assert.False(f.btnFinish.Enabled)
                       ' A task already at 100% has Finish and Cancel disabled but Add enabled.
                       Assert.False(f.btnCancel.Enabled)
                       f.btnAdd.PerformClick()
                       h.Idle()
                       ' Once idle has added the new task, Finish is enabled.
                       Assert.True(f.btnFinish.Enabled)
                       f.ActivePage = clsRMPane.enumTaskPanePage.tpp_Dashboard
                       Assert.False(f.btnFinish.Visible)
                       Assert.True(f.btnRefresh.Visible)
                       ' The dashboard page hides Finish and shows Refresh, disabled while there
                       ' are no results.
                       Assert.False(f.btnRefresh.Enabled)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DashboardTitleJumpsToTheQueryItsLabelActivatesTheMapAndClosingThePaneEmptiesIt()
        UI.Run(Sub()
                   Using h As New Host()
                       DashboardMap(h)
                       Dim f As frmRMPane = h.Pane()
                       f.Show()
                       h.Select(h.Central)
                       ClickNode(f.treeviewDash, f.treeviewDash.Nodes(0))
                       ' Choosing the root node selects the query topic on the map.
                       Assert.Equal("Tasks", h.Doc.Selection.PrimaryTopic.Text)
                       Dim d As Document = h.App.Documents.Add()
                       ' Adding a document makes it active.
                       Assert.Same(d, h.App.ActiveDocument)
                       Fire(f.lblTreeview, "OnClick", EventArgs.Empty)
                       ' Clicking the tree's label brings the dashboard's map back to the front.
                       Assert.Same(h.Doc, h.App.ActiveDocument)
                       f.btnClose.PerformClick()
                       ' Closing the pane empties the dashboard tree.
                       Assert.Equal(0, f.treeviewDash.Nodes.Count)
                       h.Select(h.Central)
                       Assert.True(h.Click(R.T_BtnActivityEditCaption))
                       f.ActivePage = clsRMPane.enumTaskPanePage.tpp_Dashboard
                       ' After reopening, the dashboard has no results, so Refresh stays disabled.
                       Assert.False(f.btnRefresh.Enabled)
                   End Using
               End Sub)
    End Sub

End Class
