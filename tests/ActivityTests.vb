Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>The Activity ribbon group as the host raises its commands, and the rules it rests on.</summary>
Public Class ActivityTests

    ''' <summary>
    ''' Namespace the recurrence attributes are stored under; Recurring writes RTPeriod and
    ''' RecurInterval into it, so the code under test must read them from this namespace.
    ''' </summary>
    Private Const NS As String = "http://www.peldelix.com/resultsmanager/3"

    ''' <summary>How many times the tree prompt was shown.</summary>
    Private Shared Function TreePrompts(ByVal h As Host) As Integer
        ' Counts every shown dialog whose text contains "predecessor". This relies on the tree
        ' prompt's message including that word, and on Seen keeping one entry per showing, so two
        ' prompts count as 2.
        Return h.Dialogs.Seen.Where(Function(s) s.Contains("predecessor")).Count()
    End Function

    Private Shared Function HasStock(ByVal m_Topic As Topic, ByVal s_Urn As String) As Boolean
        ' Turns a URN-style resource value into its MmStockIcon code first, because the stub's
        ' ContainsStockIcon works on codes and maps each back to a URN to compare.
        Return m_Topic.Icons.ContainsStockIcon(Utilities.f_StockIconURNtoCode(s_Urn))
    End Function

    ''' <summary>A task with a due date that repeats every i_Period units of the interval.</summary>
    Private Shared Function Recurring(ByVal h As Host, ByVal s_Text As String, ByVal d_Due As Date, ByVal i_Period As Integer, ByVal i_Interval As Integer, Optional ByVal m_Parent As Topic = Nothing) As Topic
        ' With no parent given, AddTask decides where the topic goes. The tests then read the new
        ' task's Complete as 0, or as the value passed.
        Dim t As Topic = h.AddTask(s_Text, m_Parent)
        t.Task.DueDate = d_Due
        ' Both values are stored as strings, because Attributes only holds strings. The period is
        ' the count, and the interval picks the unit or the mode, as the calling tests note.
        t.Attributes(NS).SetAttributeValue("RTPeriod", i_Period.ToString)
        t.Attributes(NS).SetAttributeValue("RecurInterval", i_Interval.ToString)
        Return t
    End Function

#Region "Jobs"

    <Fact>
    Public Sub EditActivityOpensThePaneOnTheSelectionAndASecondClickClosesIt()
        UI.Run(Sub()
                   Using h As New Host()
                       ' A start of 50% lets the test check that the pane shows the selected
                       ' task's own value, not a default.
                       Dim t = h.AddTask("Write", i_Complete:=50)
                       h.Select(t)
                       Assert.True(h.Click(R.T_BtnActivityEditCaption))
                       Assert.True(h.Checked(R.T_BtnActivityEditCaption))
                       Assert.True(h.App.TaskPanes(1).Visible)
                       Dim f = h.Pane()
                       Assert.Equal(clsRMPane.enumTaskPanePage.tpp_ActivityEditor, f.ActivePage)
                       Assert.True(f.btnFinish.Enabled)
                       Assert.Contains("50", f.cboPercent.Text)
                       ' A second click does more than hide the pane: the TaskPanes count drops to
                       ' 0, so the pane is removed.
                       Assert.True(h.Click(R.T_BtnActivityEditCaption))
                       Assert.False(h.Checked(R.T_BtnActivityEditCaption))
                       Assert.Equal(0, h.App.TaskPanes.Count)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FinishSetsTheSelectedActivityToHundredPercent()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t = h.AddTask("Write", i_Complete:=25)
                       h.Select(t)
                       Assert.True(h.Click(R.T_BtnActivityFinishCaption))
                       Assert.Equal(100, t.Task.Complete)
                       ' A topic with no subtopics is finished directly, without the predecessor
                       ' prompt.
                       Assert.Equal(0, TreePrompts(h))
                       ' Finish turns off once the task reaches 100.
                       ' EnableStatesFollowTheSelection checks the same rule from the other side.
                       Assert.False(h.Enabled(R.T_BtnActivityFinishCaption))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FinishAnsweredYesFinishesThePredecessorTree()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim p = h.AddTask("Release")
                       ' The third argument is the starting percent. The grandchild c2 starts at
                       ' the default of 0, so the Yes answer must reach two levels down.
                       Dim c1 = h.AddTask("Build", p, 30)
                       Dim c2 = h.AddTask("Test", c1)
                       h.Select(p)
                       h.Dialogs.Answer(DialogResult.Yes)
                       Assert.True(h.Click(R.T_BtnActivityFinishCaption))
                       ' One prompt covers the whole tree, not one prompt per level.
                       Assert.Equal(1, TreePrompts(h))
                       Assert.Equal({100, 100, 100}, {p.Task.Complete, c1.Task.Complete, c2.Task.Complete})
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub FinishOfARecurringTaskMovesItOnByItsPeriodInsteadOfFinishing()
        UI.Run(Sub()
                   Using h As New Host()
                       ' Period 2 with interval 3 gives two weeks. The due date moves by 14 days,
                       ' and the start date, set 2 days earlier, moves by the same 14 days, so the
                       ' gap between them stays 2 days.
                       Dim t = Recurring(h, "Report", #3/10/2026#, 2, 3) ' every 2 weeks from the due date
                       t.Task.StartDate = #3/8/2026#
                       h.Select(t)
                       Assert.True(h.Click(R.T_BtnActivityFinishCaption))
                       ' Complete stays 0 rather than becoming 100, so the task stays open for its
                       ' next occurrence.
                       Assert.Equal(0, t.Task.Complete)
                       Assert.Equal(#3/24/2026#, t.Task.DueDate)
                       Assert.Equal(#3/22/2026#, t.Task.StartDate)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AddActivityAddsAnActionSiblingSelectedAtTheNextIdle()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t = h.AddTask("Write")
                       h.Select(t)
                       Assert.True(h.Click(R.T_BtnActivityAddCaption))
                       ' The new topic is the last child of the central topic. It is a sibling of
                       ' t, added after it.
                       Dim n As Topic = h.Central.SubTopics(False).Cast(Of Topic).Last()
                       Assert.NotSame(t, n)
                       Assert.Equal(R.T_colProjTypeAction, n.Text)
                       Assert.Equal(0, n.Task.Complete)
                       ' Right after the click the selection is unchanged. The move to the new
                       ' topic waits for the idle event, which h.Idle raises.
                       Assert.Same(t, h.Doc.Selection.PrimaryTopic)
                       Assert.True(h.App.TaskPanes(1).Visible)
                       h.Idle()
                       Assert.Same(n, h.Doc.Selection.PrimaryTopic)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub InsertActivityAddsAnActionChildSelectedAtTheNextIdle()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t = h.AddTask("Write")
                       h.Select(t)
                       Assert.True(h.Click(R.T_BtnActivityInsertCaption))
                       ' Single also checks that Insert added exactly one child.
                       Dim n As Topic = t.SubTopics(False).Cast(Of Topic).Single()
                       Assert.Equal(R.T_colProjTypeAction, n.Text)
                       Assert.Equal(0, n.Task.Complete)
                       Assert.Same(t, h.Doc.Selection.PrimaryTopic)
                       h.Idle()
                       Assert.Same(n, h.Doc.Selection.PrimaryTopic)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ProjectAndSubprojectMarkTheTypeAndASecondClickReturnsToAction()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t = h.AddTask("Launch")
                       h.Select(t)
                       h.Click(R.T_BtnActivityProjectCaption)
                       ' Project, then Subproject, swaps one custom icon for the other, so at most
                       ' one of the two is present.
                       Assert.True(t.Icons.ContainsCustomIcon(R.T_IconProjectSig))
                       h.Click(R.T_BtnActivitySubprojectCaption)
                       Assert.False(t.Icons.ContainsCustomIcon(R.T_IconProjectSig))
                       Assert.True(t.Icons.ContainsCustomIcon(R.T_IconSubprojectSig))
                       h.Click(R.T_BtnActivitySubprojectCaption)
                       ' A second Subproject click removes the icon but leaves the topic a task at
                       ' 0%.
                       Assert.False(t.Icons.ContainsCustomIcon(R.T_IconSubprojectSig))
                       Assert.Equal(0, t.Task.Complete)
                       h.Click(R.T_BtnActivityActionCaption)
                       ' Action toggles: on a task it sets Complete to -1, which is "not set" and
                       ' so no task. A second click restores 0.
                       Assert.Equal(-1, t.Task.Complete)
                       h.Click(R.T_BtnActivityActionCaption)
                       Assert.Equal(0, t.Task.Complete)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub CommittedAndSomedayAreOneTriStateToggle()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t = h.AddTask("Write")
                       h.Select(t)
                       h.Click(R.T_BtnActivityCommittedCaption)
                       Assert.True(HasStock(t, R.T_IconCommittedSig))
                       ' Someday replaces Committed instead of adding a second icon.
                       h.Click(R.T_BtnActivitySomedayCaption)
                       Assert.False(HasStock(t, R.T_IconCommittedSig))
                       Assert.True(HasStock(t, R.T_IconSomedaySig))
                       h.Click(R.T_BtnActivitySomedayCaption)
                       ' Clicking the active state again clears it. The three states are
                       ' committed, someday and neither, and "neither" leaves no icons at all.
                       Assert.Equal(0, t.Icons.Count)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DeadlineTogglesItsMarkerAndGivesAnOpenDueDateToday()
        UI.Run(Sub()
                   Using h As New Host()
                       ' A plain subtopic, not a task, so the test also shows that Deadline makes
                       ' it a task with Complete 0.
                       Dim t = h.Central.AddSubTopic("Idea")
                       h.Select(t)
                       h.Click(R.T_BtnActivityDeadlineCaption)
                       Assert.True(HasStock(t, R.T_IconDeadlineSig))
                       Assert.Equal(0, t.Task.Complete)
                       Assert.Equal(Date.Today, t.Task.DueDate)
                       ' Only the marker is checked on the second click; the due date is not
                       ' asserted.
                       h.Click(R.T_BtnActivityDeadlineCaption)
                       Assert.False(HasStock(t, R.T_IconDeadlineSig))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ExcludedTogglesTheBlockingMarker()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t = h.AddTask("Write")
                       h.Select(t)
                       h.Click(R.T_BtnActivityBlockCaption)
                       Assert.True(HasStock(t, R.T_IconBlockingSig))
                       h.Click(R.T_BtnActivityBlockCaption)
                       Assert.False(HasStock(t, R.T_IconBlockingSig))
                   End Using
               End Sub)
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub EnableStatesFollowTheSelection()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The task starts finished, so the Finish checks further down begin
                       ' disabled.
                       Dim t = h.AddTask("Write", i_Complete:=100)
                       ' Nothing selected: the selection commands are off, the others do nothing.
                       For Each s In {R.T_BtnActivityEditCaption, R.T_BtnActivityFinishCaption, R.T_BtnActivityAddCaption, R.T_BtnActivityInsertCaption, R.T_BtnActivityActionCaption}
                           Assert.False(h.Enabled(s), s)
                       Next
                       For Each s In {R.T_BtnActivityProjectCaption, R.T_BtnActivityCommittedCaption, R.T_BtnActivityDeadlineCaption, R.T_BtnActivityBlockCaption}
                           ' These commands accept the click with nothing selected. The next two
                           ' asserts show that they add no icons and open no pane.
                           Assert.True(h.Click(s), s)
                       Next
                       Assert.Equal(0, t.Icons.Count)
                       Assert.Equal(0, h.App.TaskPanes.Count)
                       ' The central topic: insert only; a finished task: no finish.
                       h.Select(h.Central)
                       ' On the central topic Add is off and Insert is on. Finish is off as well.
                       Assert.False(h.Enabled(R.T_BtnActivityAddCaption))
                       Assert.True(h.Enabled(R.T_BtnActivityInsertCaption))
                       Assert.False(h.Enabled(R.T_BtnActivityFinishCaption))
                       h.Select(t)
                       Assert.True(h.Enabled(R.T_BtnActivityAddCaption))
                       Assert.True(h.Enabled(R.T_BtnActivityEditCaption))
                       ' A selected task at 100% keeps Finish off, while Edit and Add are on.
                       Assert.False(h.Enabled(R.T_BtnActivityFinishCaption))
                       t.Task.Complete = 99
                       ' The enable state is read again from the live task data, without selecting
                       ' the topic again.
                       Assert.True(h.Enabled(R.T_BtnActivityFinishCaption))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub TreePromptNoFinishesOnlyTheTopicCancelNothingAndFinishedTreesAreNotAsked()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim p = h.AddTask("Release")
                       Dim c = h.AddTask("Build", p)
                       h.Select(p)
                       h.Dialogs.Answer(DialogResult.Cancel)
                       h.Click(R.T_BtnActivityFinishCaption)
                       ' Cancel leaves both the parent and the child untouched.
                       Assert.Equal({0, 0}, {p.Task.Complete, c.Task.Complete})
                       h.Dialogs.Answer(DialogResult.No)
                       h.Click(R.T_BtnActivityFinishCaption)
                       ' No finishes only the selected topic and leaves the child at 0. Each
                       ' answer came after its own prompt, which gives the count of 2.
                       Assert.Equal({100, 0}, {p.Task.Complete, c.Task.Complete})
                       Assert.Equal(2, TreePrompts(h))
                       ' Only finished or non-task topics below: no prompt.
                       c.Task.Complete = 100
                       p.AddSubTopic("Note")
                       p.Task.Complete = 0
                       h.Select(p)
                       h.Click(R.T_BtnActivityFinishCaption)
                       ' With nothing left open below, no prompt is shown (the count stays 2), and
                       ' the parent is finished directly.
                       Assert.Equal(2, TreePrompts(h))
                       Assert.Equal(100, p.Task.Complete)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ARecurringTreeResetsItsPredecessorsAndFinishIntervalsCountFromToday()
        UI.Run(Sub()
                   Using h As New Host()
                       ' Interval 8 counts the period from the day of finishing, not from the old
                       ' due date. That is why the expected due date is today plus 3 days.
                       Dim p = Recurring(h, "Weekly review", #3/10/2026#, 3, 8) ' 3 days from finishing
                       Dim c = h.AddTask("Inbox", p, 60)
                       h.Select(p)
                       h.Dialogs.Answer(DialogResult.Yes)
                       h.Click(R.T_BtnActivityFinishCaption)
                       ' With Yes on a recurring parent, the child at 60% goes back to 0 instead
                       ' of reaching 100.
                       Assert.Equal(0, c.Task.Complete)
                       ' The parent also stays at 0, because recurring moves it on instead of
                       ' finishing it.
                       Assert.Equal(0, p.Task.Complete)
                       Assert.Equal(Date.Today.AddDays(3), p.Task.DueDate)
                   End Using
               End Sub)
    End Sub

#End Region

End Class
