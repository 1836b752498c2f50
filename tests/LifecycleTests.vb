Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>The host's Options page and shut-down, as the host drives them.</summary>
Public Class LifecycleTests

    <Fact>
    Public Sub OptionsPageInitialisesValidatesAndSubmitsAChangedValue()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The host holds exactly one option pane, and its window handle leads back
                       ' to the add-in's frmOptions through Control.FromHandle.
                       Dim o_Pane As OptionPane = h.App.OptionPanes.Cast(Of OptionPane).Single()
                       Dim f As frmOptions = CType(System.Windows.Forms.Control.FromHandle(New IntPtr(o_Pane.hWnd)), frmOptions)
                       ' The current value is kept so Finally can put it back, since Submit below
                       ' changes it.
                       Dim b_Old As Boolean = ConnectFunctions.o_G.Options.FunnelTimelines
                       Try
                           ' The box is flipped before InitializeData so the assertion proves that
                           ' the event reloads the form from Options, discarding the flip.
                           f.chkFunnelTimelines.Checked = Not b_Old
                           o_Pane.RaiseInitializeData()
                           Assert.Equal(b_Old, f.chkFunnelTimelines.Checked)
                           Assert.Equal(ConnectFunctions.o_G.Options.DictionaryFolder, f.txtDictionaryFolder.Text)
                           ' Unchanged and changed forms are both accepted; Submit keeps the change.
                           Assert.True(o_Pane.RaiseValidateData())
                           f.chkFunnelTimelines.Checked = Not b_Old
                           Assert.True(o_Pane.RaiseValidateData())
                           o_Pane.RaiseSubmit()
                           Assert.Equal(Not b_Old, ConnectFunctions.o_G.Options.FunnelTimelines)
                           ' With b_Old as the default, a stored "Not b_Old" can only come from
                           ' Submit having persisted the change.
                           Assert.Equal(Not b_Old, Commons.f_ReadBooleanOption("FunnelTimelines", b_Old))
                       Finally
                           ConnectFunctions.o_G.Options.FunnelTimelines = b_Old
                       End Try
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ShutdownRemovesTabTypeAndPanesAndSavesPendingDictionaryEdits()
        UI.Run(Sub()
                   ' Both variables are declared outside Using so the assertions after disposal
                   ' can still reach the application and the dictionary file.
                   Dim o_App As Application = Nothing
                   Dim s_File As String = Nothing
                   Using h As New Host()
                       o_App = h.App
                       h.Select(h.AddTask("Task"))
                       Assert.True(h.Click(R.T_BtnActivityEditCaption))
                       Assert.Equal(1, o_App.TaskPanes.Count)
                       Dim o_D = ConnectFunctions.o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources)
                       s_File = o_D.FilePath
                       ' With the file deleted, finding the entry in it afterwards shows it was
                       ' written at shut-down from the edit still pending.
                       File.Delete(s_File)
                       Assert.Equal("", h.AddIn.CommandLine(8043, 9031, "Shutdown Sam", ""))
                   End Using
                   ' Disposing the host shuts the add-in down. o_G is then Nothing, and the tab,
                   ' business types, option pane and task pane are all gone from the application.
                   Assert.Null(ConnectFunctions.o_G)
                   Assert.Empty(o_App.Ribbon.Tabs.Cast(Of RibbonTab))
                   Assert.Equal(0, o_App.BusinessTypeRegistry.Count)
                   Assert.Empty(o_App.OptionPanes.Cast(Of OptionPane))
                   Assert.Equal(0, o_App.TaskPanes.Count)
                   Assert.Contains("Shutdown Sam", File.ReadAllLines(s_File))
               End Sub)
    End Sub

End Class
