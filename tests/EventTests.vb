Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>The host's document, selection and edit events as the stand-in's model raises them.</summary>
Public Class EventTests

    ''' <summary>
    ''' Namespace of the add-in's topic attributes. The test writes a GhostVCO attribute under it so
    ''' that a topic reads as a dashboard result.
    ''' </summary>
    Private Const T_NS As String = "http://www.peldelix.com/resultsmanager/3"

    <Fact>
    Public Sub ActivatedMapBecomesActiveAndClosedMapIsDropped()
        UI.Run(Sub()
                   Using h As New Host()
                       ' Adding a document makes it the add-in's active map at once.
                       Dim d2 As Document = h.App.Documents.Add()
                       Assert.Same(d2, ConnectFunctions.o_G.Maps.ActiveMap.Document)
                       Dim s_File As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mmap")
                       d2.SaveAs(s_File)
                       h.Doc.Activate()
                       Assert.Same(h.Doc, ConnectFunctions.o_G.Maps.ActiveMap.Document)
                       ' Closing a map that is not active drops it from the add-in's maps, leaving
                       ' only the first.
                       d2.Close()
                       Assert.False(ConnectFunctions.o_G.Maps.ContainsDocument(d2))
                       Assert.Equal(1, ConnectFunctions.o_G.Maps.Count)
                       ' Reopening the saved file registers it again and makes it active.
                       Dim d3 As Document = h.App.Documents.Open(s_File)
                       Assert.Same(d3, ConnectFunctions.o_G.Maps.ActiveMap.Document)
                       ' Closing the active map deactivates it; the host then activates the other.
                       d3.Close()
                       Assert.False(ConnectFunctions.o_G.Maps.ContainsDocument(d3))
                       Assert.Same(h.Doc, ConnectFunctions.o_G.Maps.ActiveMap.Document)
                       File.Delete(s_File)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RibbonStateFollowsTheSelection()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim t As Topic = h.AddTask("Task")
                       ' Edit is off with nothing selected. The central topic enables edit but not
                       ' add, and a task topic enables add.
                       Assert.False(h.Enabled(R.T_BtnActivityEditCaption))
                       h.Select(h.Central)
                       Assert.True(h.Enabled(R.T_BtnActivityEditCaption))
                       Assert.False(h.Enabled(R.T_BtnActivityAddCaption))
                       h.Select(t)
                       Assert.True(h.Enabled(R.T_BtnActivityAddCaption))
                       Assert.Same(t, ConnectFunctions.o_G.Maps.ActiveMap.Selection.PrimaryTopic)
                       h.Select(h.Central)
                       Assert.False(h.Enabled(R.T_BtnActivityAddCaption))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub EditedDashboardResultAwaitsPublishingWhileEditedSourceTopicIsMarkedEdited()
        UI.Run(Sub()
                   ' A map saved earlier, without the add-in, holding a dashboard result and a source topic.
                   Dim s_File As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".mmap")
                   ' A separate Application without the add-in writes the file, so the add-in
                   ' first meets these topics when the file is opened.
                   Dim o_Other As New Application()
                   Dim d As Document = o_Other.Documents.Add()
                   d.CentralTopic.AddSubTopic("Result")(T_NS).SetAttributeValue("GhostVCO", "<vco/>")
                   d.CentralTopic.AddSubTopic("Source")
                   d.SaveAs(s_File)
                   Using h As New Host()
                       Dim m_Map As Document = h.App.Documents.Open(s_File)
                       Dim o_Map As clsMap = ConnectFunctions.o_G.Maps.ActiveMap
                       Assert.Same(m_Map, o_Map.Document)
                       Assert.False(h.Enabled(R.T_BtnQueryPublishCaption))
                       ' Editing the result topic gives an unpublished edit and enables publish,
                       ' but does not count as an edit of the map.
                       m_Map.CentralTopic.SubTopics.Item(1).Text = "Result edited"
                       Assert.True(o_Map.HasUnpublishedEdits)
                       Assert.False(o_Map.HasBeenEdited)
                       Assert.True(h.Enabled(R.T_BtnQueryPublishCaption))
                       ' Editing the plain topic is what sets HasBeenEdited.
                       m_Map.CentralTopic.SubTopics.Item(2).Text = "Source edited"
                       Assert.True(o_Map.HasBeenEdited)
                       ' The map's default member, called with False, is also true after both
                       ' edits.
                       Assert.True(o_Map(False))
                   End Using
                   ' The file is deleted only after the host has been disposed and its documents
                   ' closed.
                   File.Delete(s_File)
               End Sub)
    End Sub

End Class
