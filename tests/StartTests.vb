Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>Start-up and shut-down as the host drives them.</summary>
Public Class StartTests

    <Fact>
    Public Sub ConnectBuildsTheTabMenusBusinessTypeAndTrialThenInstallsThePackage()
        ' The Using block disposes the host when the body ends, even when an assertion throws.
        UI.Run(Sub()
                   Using h As New Host()
                       ' Single() throws unless exactly one ribbon tab exists, so this line also
                       ' checks the tab count.
                       Dim o_Tab As RibbonTab = h.App.Ribbon.Tabs.Cast(Of RibbonTab).Single()
                       Assert.Equal(f_Format(R.T_TabCaption), o_Tab.Caption)
                       Assert.Equal(5, o_Tab.Groups.Cast(Of RibbonGroup).Count())
                       ' Only commands on the topic context menu are counted; commands placed
                       ' elsewhere are ignored.
                       Assert.Equal(3, h.App.Commands.Cast(Of Command).Count(Function(c) c.IsOnDynamicMenu(MmDynamicMenu.mmDynamicMenuContextTopic)))
                       Assert.Equal(1, h.App.BusinessTypeRegistry.Count)
                       Assert.True(ConnectFunctions.o_G.Maps.ContainsDocument(h.Doc))
                       Assert.True(ConnectFunctions.o_G.Options.IsLicensed)
                       ' The second argument is the failure message, so a failing check shows the
                       ' per-user init's status text.
                       Assert.True(ConnectFunctions.o_G.PerUserInit.Ready, ConnectFunctions.o_G.PerUserInit.StatusMessage)
                       ' The search covers every subdirectory of the map parts folder, so one
                       ' .mmmp file anywhere below it passes.
                       Assert.NotEmpty(Directory.GetFiles(h.App.Path(MmDirectory.mmDirectoryMapParts), "*.mmmp", SearchOption.AllDirectories))
                       Assert.Equal(1, h.App.OptionPanes.Cast(Of OptionPane).Count())
                   End Using
               End Sub)
    End Sub

End Class
