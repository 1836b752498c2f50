Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>Connect.CommandLine as an outside caller uses it.</summary>
Public Class CommandLineTests

    ''' <summary>
    ''' Each CommandLine call passes a command code, an argument code and two strings. A result that
    ''' starts with "!" is a refusal, and an empty string is a success with nothing to return. Here
    ''' 8010 returns one part of the add-in assembly's version: 9010 the major number, 9011 the
    ''' minor and 9012 the build.
    ''' </summary>
    <Fact>
    Public Sub ReadsMarkersVersionUserNameAndLicenceAndRefusesUnknownCodes()
        UI.Run(Sub()
                   Using h As New Host()
                       Assert.Equal("", h.AddIn.CommandLine(8000, 0, "", ""))
                       Assert.Equal("!", h.AddIn.CommandLine(8001, 0, "", ""))
                       Assert.Equal(vbNewLine, h.AddIn.CommandLine(8002, 0, "", ""))
                       Dim v As Version = GetType(Connect).Assembly.GetName().Version
                       Assert.Equal(v.Major.ToString, h.AddIn.CommandLine(8010, 9010, "", ""))
                       Assert.Equal(v.Minor.ToString, h.AddIn.CommandLine(8010, 9011, "", ""))
                       Assert.Equal(v.Build.ToString, h.AddIn.CommandLine(8010, 9012, "", ""))
                       Assert.Equal(h.App.Options.UserName.Trim, h.AddIn.CommandLine(8020, 0, "", ""))
                       Assert.Equal("", h.AddIn.CommandLine(8030, 0, "", ""))
                       ' Unknown command codes, and unknown argument codes for commands that take
                       ' one, are returned as messages carrying the offending number, not raised
                       ' as errors. Callers must therefore check for the leading "!".
                       Assert.Equal("!Unknown command 1234", h.AddIn.CommandLine(1234, 0, "", ""))
                       Assert.Equal("!Unknown argument 9999", h.AddIn.CommandLine(8010, 9999, "", ""))
                       Assert.Equal("!Unknown argument 9999", h.AddIn.CommandLine(8041, 9999, "", ""))
                       Assert.Equal("!Unknown argument 9999", h.AddIn.CommandLine(8100, 9999, "", ""))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub WritesUpdatesAndReadsADictionaryThenSavesItAtIdle()
        UI.Run(Sub()
                   Using h As New Host()
                       ' Argument 9032 picks the dictionary whose user file sits in the configured
                       ' dictionary folder and is named "User_" plus the contexts asset name.
                       ' Command 8040 returns that path.
                       Dim s_Path As String = h.AddIn.CommandLine(8040, 9032, "", "")
                       Assert.Equal(Path.Combine(ConnectFunctions.o_G.Options.DictionaryFolder, "User_" & R.T_AssetNameContexts & ".txt"), s_Path)
                       ' Write replaces the list (trimmed, blanks dropped); Read sorts it.
                       Assert.Equal("", h.AddIn.CommandLine(8042, 9032, "@Phone; @Desk;;", ";"))
                       ' The fourth string is the separator both ways. With ";" the write splits
                       ' "@Phone; @Desk;;" into the two names @Phone and @Desk. With "," the read
                       ' joins the sorted names back as "@Desk,@Phone".
                       Assert.Equal("@Desk,@Phone", h.AddIn.CommandLine(8041, 9032, "", ","))
                       ' Update adds only new names, and says so when there are none.
                       Assert.Equal("", h.AddIn.CommandLine(8043, 9032, "@Phone" & vbNewLine & "@Car", ""))
                       ' "@Desk" is already in the list, so nothing is added and the name itself
                       ' comes back as an unknown argument.
                       Assert.Equal("!Unknown argument @Desk", h.AddIn.CommandLine(8043, 9032, "@Desk", ""))
                       ' With an empty separator, names are split and joined by new lines. After
                       ' the update adds @Car, the read gives @Car, @Desk, @Phone in sorted order.
                       Assert.Equal("@Car" & vbNewLine & "@Desk" & vbNewLine & "@Phone", h.AddIn.CommandLine(8041, 9032, "", ""))
                       ' Saving happens when the host goes idle. The file keeps insertion order
                       ' (@Phone, @Desk, @Car), while the read above returned the names sorted.
                       h.Idle()
                       Assert.Equal({"@Phone", "@Desk", "@Car"}, File.ReadAllLines(s_Path))
                       ' An empty write clears the dictionary.
                       Assert.Equal("", h.AddIn.CommandLine(8042, 9032, "", ""))
                       ' After the clear, the read may give Nothing or "", so both are accepted.
                       Assert.True(String.IsNullOrEmpty(h.AddIn.CommandLine(8041, 9032, "", "")))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RunsEditStopFinishAndInsertOnTheSelection()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Task")
                       Dim u As Topic = h.AddTask("Other")
                       ' Nothing selected yet.
                       Assert.Equal("!Cannot edit selection", h.AddIn.CommandLine(8100, 9101, "", ""))
                       Assert.Equal("!Cannot finish activity at selection", h.AddIn.CommandLine(8100, 9103, "", ""))
                       Assert.Equal("!Cannot insert activity at selection", h.AddIn.CommandLine(8100, 9104, "", ""))
                       h.Select(t)
                       ' With a topic selected, edit activates the add-in's pane, and 9102
                       ' deactivates it again.
                       Assert.Equal("", h.AddIn.CommandLine(8100, 9101, "", ""))
                       Assert.True(ConnectFunctions.o_G.RMPane.Activated)
                       Assert.Equal("", h.AddIn.CommandLine(8100, 9102, "", ""))
                       Assert.False(ConnectFunctions.o_G.RMPane.Activated)
                       ' Finish sets the selected task to 100 percent complete.
                       Assert.Equal("", h.AddIn.CommandLine(8100, 9103, "", ""))
                       Assert.Equal(100, t.Task.Complete)
                       h.Select(u)
                       ' Insert adds one unfinished activity below the selected topic. The new
                       ' topic is the primary selection only once the host has gone idle, hence
                       ' the check after Idle.
                       Assert.Equal("", h.AddIn.CommandLine(8100, 9104, "", ""))
                       Assert.Equal(1, u.SubTopics.Count)
                       ' Topic collections here are indexed from 1.
                       Assert.Equal(0, u.SubTopics.Item(1).Task.Complete)
                       h.Idle()
                       Assert.Same(u.SubTopics.Item(1), h.Doc.Selection.PrimaryTopic)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RunCommandsAnswerNoMapOpen()
        UI.Run(Sub()
                   Using h As New Host(b_WithMap:=False)
                       For Each i_Arg As Integer In {9101, 9103, 9104, 9110, 9120, 9121}
                           ' Without a map, the selection, dashboard and publish commands all
                           ' answer "!No map open".
                           Assert.Equal("!No map open", h.AddIn.CommandLine(8100, i_Arg, "", ""))
                       Next
                       ' 9102, which deactivates the pane, still succeeds with no map.
                       Assert.Equal("", h.AddIn.CommandLine(8100, 9102, "", ""))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RefreshesTheDashboardOfASavedMapAndPublishesItsEdits()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Call the bank")
                       ' The new map has never been saved, so refresh refuses, and the silent
                       ' publish finds nothing to publish.
                       Assert.Equal("!Map is not saved", h.AddIn.CommandLine(8100, 9110, "", ""))
                       Assert.Equal("!No unpublished updates", h.AddIn.CommandLine(8100, 9121, "", ""))
                       Dim s_File As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mmap")
                       h.Doc.SaveAs(s_File)
                       Try
                           ' Once saved, but with no topic carrying a query, the refresh reports
                           ' failure.
                           Assert.Equal("!Failed to refresh dashboard queries", h.AddIn.CommandLine(8100, 9110, "", ""))
                           Dim q As Topic = h.Central.AddSubTopic("Open actions")
                           ' The topic becomes a query whose where clause picks tasks between 0
                           ' and 99 percent complete. The unfinished "Call the bank" task
                           ' therefore appears as a result under it after the refresh.
                           BusinessTopics.p_AttachQueryBusinessType(q)
                           BusinessTopics.p_WriteBTWhereClause(q, "(vco_percent between 0 and 99)")
                           Assert.Equal("", h.AddIn.CommandLine(8100, 9110, "", ""))
                           ' The result may sit at any depth below the query topic, hence the
                           ' recursive search.
                           Dim r As Topic = f_Result(q, "Call the bank")
                           Assert.NotNull(r)
                           ' Editing the result's completion gives the map an unpublished edit.
                           r.Task.Complete = 50
                           ' The prompting publish is declined, the silent one goes through.
                           h.Dialogs.Answer(DialogResult.Cancel)
                           Assert.Equal("!Failed to publish updates", h.AddIn.CommandLine(8100, 9120, "", ""))
                           ' The declined prompt names the saved map file.
                           Assert.Contains(h.Dialogs.Seen, Function(s) s.Contains(s_File))
                           Assert.Equal("", h.AddIn.CommandLine(8100, 9121, "", ""))
                           ' Publishing copies the 50 percent back onto the source task and clears
                           ' the map's unpublished flag.
                           Assert.Equal(50, t.Task.Complete)
                           Assert.False(ConnectFunctions.o_G.Maps.ActiveMap.HasUnpublishedEdits)
                       Finally
                           ' The temporary map is deleted even when an assertion fails.
                           File.Delete(s_File)
                       End Try
                   End Using
               End Sub)
    End Sub

    ''' <summary>The first topic below the parent, at any depth, with this text.</summary>
    Private Shared Function f_Result(ByVal m_Parent As Topic, ByVal s_Text As String) As Topic
        ' Depth-first search: each child is tested, then its whole subtree is searched before the
        ' next sibling. For a parent with children A (holding X) and B, the order is A, X, B, and
        ' the first match wins.
        For Each m_Topic As Topic In m_Parent.AllSubTopics
            If m_Topic.Text = s_Text Then Return m_Topic
            Dim m_Found As Topic = f_Result(m_Topic, s_Text)
            If m_Found IsNot Nothing Then Return m_Found
        Next
        Return Nothing
    End Function

End Class
