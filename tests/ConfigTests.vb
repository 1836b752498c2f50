Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>Map configuration and application configuration groups.</summary>
Public Class ConfigTests

    ''' <summary>
    ''' A fresh list is taken on each call, so groups added since the last call are seen.
    ''' </summary>
    Private Shared Function Groups(ByVal h As Host) As List(Of MapMarkerGroup)
        Return h.Doc.MapMarkerGroups.Cast(Of MapMarkerGroup).ToList()
    End Function

    Private Shared Function Labels(ByVal g As MapMarkerGroup) As List(Of String)
        ' Labels keep the group's own order, so the assertions check order as well as content.
        Return g.Cast(Of MapMarker).Select(Function(m) m.Label).ToList()
    End Function

    <Fact>
    Public Sub AddMarkersAsksThenPutsTheAddInMarkerGroupsInTheMapAndRepairsThem()
        UI.Run(Sub()
                   Using h As New Host()
                       ' With the confirmation cancelled, the click adds no group named after the
                       ' add-in's short name.
                       h.Dialogs.Answer(DialogResult.Cancel)
                       h.Click(R.T_BtnAddMarkersCaption)
                       Assert.DoesNotContain(Groups(h), Function(g) g.Name = R.T_AppNameShort)
                       ' An old-named group is renamed and filled.
                       h.Doc.MapMarkerGroups.AddIconMarkerGroup("ResultManager")
                       h.Dialogs.Answer(DialogResult.OK)
                       h.Click(R.T_BtnAddMarkersCaption)
                       ' Single also proves that the renamed old group was not left beside a
                       ' second new one.
                       Dim o_Main As MapMarkerGroup = Groups(h).Single(Function(g) g.Name = R.T_AppNameShort)
                       Assert.Equal({R.T_colCommitted1, R.T_colCommitted0}, Labels(o_Main))
                       ' A second icon group, named with the short name plus the type query
                       ' caption, holds the project and subproject labels.
                       Dim o_Type As MapMarkerGroup = Groups(h).Single(Function(g) g.Name = R.T_AppNameShort & " " & R.T_Q_vco_Type)
                       Assert.Equal({R.T_colProjTypeProject, R.T_colProjTypeSubproject}, Labels(o_Type))
                       ' Contexts and areas get text-label groups rather than icon groups.
                       Assert.Contains(Groups(h), Function(g) g.Name = R.T_AssetNameContexts AndAlso g.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel)
                       Assert.Contains(Groups(h), Function(g) g.Name = R.T_AssetNameAreas AndAlso g.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel)
                       ' The user deletes a marker and asks again: it is put back.
                       o_Main(1).Delete()
                       h.Dialogs.Answer(DialogResult.OK)
                       h.Click(R.T_BtnAddMarkersCaption)
                       ' The repair puts the deleted marker back without duplicating the remaining
                       ' one, so the count is 2 again.
                       Assert.Equal(2, Groups(h).Single(Function(g) g.Name = R.T_AppNameShort).Count)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DestinationComboStoresTheChoicePerMap()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The ribbon control, not the command, carries the item list and the
                       ' current selection.
                       Dim o_Combo As Mindjet.MindManager.Interop.Control = ComboOf(h)
                       Assert.True(h.Enabled(R.T_CboDestinationCaption))
                       ' CurrentSelection counts from 1 and Items from 0, hence the minus one. A
                       ' new map starts on the map destination.
                       Assert.Equal(R.T_DashDestinationMap, o_Combo.Items(o_Combo.CurrentSelection - 1))
                       For Each e As Utilities.enumDashDestination In {Utilities.enumDashDestination.dde_Taskpane, Utilities.enumDashDestination.dde_ThisMapNoRoot}
                           ' The item found for the destination's text becomes the selection, and
                           ' the click then makes the add-in store it.
                           o_Combo.CurrentSelection = o_Combo.FindItem(Utilities.f_DashDestinationToString(e))
                           h.Click(R.T_CboDestinationCaption)
                           Assert.Equal(e, ConnectFunctions.o_G.Maps.ActiveMap.DashDestination)
                           ' The choice is stored in the document under "DashDestination" as the
                           ' enum's integer value, with 0 as the fallback when the setting is
                           ' absent.
                           Assert.Equal(CInt(e), Commons.f_ReadDocSetting(h.Doc, "DashDestination", 0))
                           ' Asking the combo's state makes the add-in show the active map's
                           ' destination, and the next assertion relies on this call.
                           h.Enabled(R.T_CboDestinationCaption)
                           Assert.Equal(Utilities.f_DashDestinationToString(e), o_Combo.Items(o_Combo.CurrentSelection - 1))
                       Next
                       ' A second map keeps its own destination; the combo follows the active map.
                       Dim o_Doc2 As Document = h.App.Documents.Add()
                       o_Doc2.Activate()
                       h.Enabled(R.T_CboDestinationCaption)
                       ' The second map has no stored choice, so the combo shows the map default.
                       Assert.Equal(R.T_DashDestinationMap, o_Combo.Items(o_Combo.CurrentSelection - 1))
                       h.Doc.Activate()
                       ' Back on the first map, the combo shows that map's last choice, the map
                       ' destination without root.
                       h.Enabled(R.T_CboDestinationCaption)
                       Assert.Equal(R.T_DashDestinationMapNoRoot, o_Combo.Items(o_Combo.CurrentSelection - 1))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SharedMapCheckboxTogglesTheMapSetting()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The shared-map box is checked through its stored "Shared" setting and
                       ' through the map reader's IsShared.
                       AssertToggles(h, R.T_ChkIsSharedMapCaption, "Shared", Function(d) d.IsShared)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ScanJournalsCheckboxTogglesTheMapSettingUnlessSetGlobally()
        UI.Run(Sub()
                   Using h As New Host()
                       AssertToggles(h, R.T_ChkScanJournalsCaption, "ScanJournals", Function(d) d.ScanJournals)
                       ' With the global option on, the box shows ticked and is disabled whatever
                       ' the map says. The Finally puts the option back, since the options object
                       ' is shared by every test on the UI thread.
                       ConnectFunctions.o_G.Options.ScanJournals = True
                       Try
                           Assert.True(h.Checked(R.T_ChkScanJournalsCaption))
                           Assert.False(h.Enabled(R.T_ChkScanJournalsCaption))
                       Finally
                           ConnectFunctions.o_G.Options.ScanJournals = False
                       End Try
                   End Using
               End Sub)
    End Sub

    ''' <summary>Ticks and unticks the box, then ticks it again and has the map reader read the saved map.</summary>
    Private Shared Sub AssertToggles(ByVal h As Host, ByVal s_Caption As String, ByVal s_Setting As String, ByVal f_Read As Func(Of clsSourceDoc, Boolean))
        ' The box starts unticked, so the passes run True then False. Each pass asserts the box is
        ' not yet b, clicks, then checks the ticked state and the stored setting. The stored
        ' setting is read with Not b as its fallback, so a missing setting fails.
        For Each b As Boolean In {True, False}
            Assert.NotEqual(b, h.Checked(s_Caption))
            h.Click(s_Caption)
            Assert.Equal(b, h.Checked(s_Caption))
            Assert.Equal(b, Commons.f_ReadDocSetting(h.Doc, s_Setting, Not b))
        Next
        ' This final click leaves the box ticked before the save, so the reader must return True.
        h.Click(s_Caption)
        Dim s_Map As String = Path.Combine(Path.GetTempPath(), "Cfg-" & Guid.NewGuid().ToString("N") & ".mmap")
        h.Doc.SaveAs(s_Map)
        ' The setting is read back from the saved file through the add-in's source document list,
        ' which shows it survived saving.
        Assert.True(f_Read(ConnectFunctions.o_G.SourceDocs.Subscribe(ConnectFunctions.o_G.Options.SessionID, s_Map, clsDocLink.enumDocLinkAction.dla_Load, False)))
    End Sub

    <Fact>
    Public Sub EditDictionariesSavesTheSortedNamesToTheDictionaryFile()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The three dictionary types pair with the three ribbon captions by index.
                       Dim l_Types = {clsAssetDictionaries.enumAssetDictionaryType.adt_Resources, clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts, clsAssetDictionaries.enumAssetDictionaryType.adt_Areas}
                       Dim l_Captions = {R.T_BtnConfigureResourcesCaption, R.T_BtnConfigureContextsCaption, R.T_BtnConfigureAreasCaption}
                       For i As Integer = 0 To 2
                           Dim o_Dict As clsAssetDictionary = ConnectFunctions.o_G.AssetDictionaries.Item(l_Types(i))
                           Dim s_Title As String = ""
                           ' The answer runs on the editor form once it is shown. It records the
                           ' title, enters names with a blank line and a padded, differently cased
                           ' duplicate, then saves.
                           h.Dialogs.Answer(Sub(f)
                                                Dim o_Form = CType(f, frmAssetDictionaryEditor)
                                                s_Title = o_Form.Text
                                                o_Form.txtNames.Text = "Zed" & vbCrLf & vbCrLf & " alpha " & vbCrLf & "ALPHA"
                                                o_Form.btnSave.PerformClick()
                                            End Sub)
                           h.Click(l_Captions(i))
                           Assert.Equal(o_Dict.Caption & " Dictionary", s_Title)
                           ' Saving trims names, drops blank lines and keeps one of " alpha " and
                           ' "ALPHA", spelled "alpha". It then sorts without regard to case, so
                           ' "alpha" comes before "Zed", although an ordinal sort would put "Z"
                           ' (90) before "a" (97).
                           Assert.Equal({"alpha", "Zed"}, o_Dict.Names.ToArray())
                           ' The user file already holds the names when the click returns, with no
                           ' idle needed.
                           Assert.Equal({"alpha", "Zed"}, File.ReadAllLines(Path.Combine(ConnectFunctions.o_G.Options.DictionaryFolder, "User_" & o_Dict.Caption & ".txt")))
                       Next
                       ' Closing with changes asks; No keeps the saved names.
                       h.Dialogs.Answer(Sub(f)
                                            Dim o_Form = CType(f, frmAssetDictionaryEditor)
                                            o_Form.txtNames.Text = "Other"
                                            ' Later posts the cancel click, so this answer returns
                                            ' first. The "Save changes" prompt that cancel raises
                                            ' is then met by the timer and given the No queued
                                            ' next.
                                            Later(o_Form.btnCancel)
                                        End Sub)
                       h.Dialogs.Answer(DialogResult.No)
                       h.Click(R.T_BtnConfigureAreasCaption)
                       Assert.Contains(h.Dialogs.Seen, Function(s) s.Contains("Save changes to " & R.T_AssetNameAreas))
                       ' No discards "Other", leaving the names saved earlier.
                       Assert.Equal({"alpha", "Zed"}, ConnectFunctions.o_G.AssetDictionaries.Item(l_Types(2)).Names.ToArray())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub OptionsDialogSavesRestoresDefaultsAndMovesTheDictionaryFolder()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim o As clsOptions = ConnectFunctions.o_G.Options
                       Dim s_OldFolder As String = o.DictionaryFolder
                       Dim s_NewFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cfg-dict-" & Guid.NewGuid().ToString("N"))).FullName
                       ' A name is added and saved into the old folder first, so that moving the
                       ' folder has content to carry.
                       ConnectFunctions.o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts).Add("Phone")
                       ConnectFunctions.o_G.AssetDictionaries.SaveIfScheduled(True)
                       Try
                           Dim b_Refresh As Boolean = False
                           h.Dialogs.Answer(Sub(f)
                                                Dim o_Form = CType(f, frmOptions)
                                                o_Form.chkAccumulateAssets.Checked = False
                                                o_Form.chkFunnelTimelines.Checked = False
                                                ' The refresh box's state as the dialog opens,
                                                ' asserted below to be ticked.
                                                b_Refresh = o_Form.chkRefreshCacheFiles.Checked
                                                o_Form.txtDictionaryFolder.Text = s_NewFolder
                                                o_Form.btnOK.PerformClick()
                                            End Sub)
                           h.Click(R.T_BtnConfigureOptionsCaption)
                           Assert.True(b_Refresh)
                           Assert.False(o.AccumulateAssets)
                           Assert.False(o.FunnelTimelines)
                           ' The stored option is read with the opposite fallback, so a value that
                           ' was never written would fail.
                           Assert.False(Commons.f_ReadBooleanOption("AccumulateAssets", True))
                           Assert.Equal(s_NewFolder, Commons.f_ReadStringOption("DictionaryFolder", ""))
                           ' After the folder changes, the contexts file in the new folder holds
                           ' "Phone".
                           Assert.Contains("Phone", File.ReadAllLines(Path.Combine(s_NewFolder, "User_" & R.T_AssetNameContexts & ".txt")))
                           ' Cancel with changes asks; No keeps the stored options.
                           h.Dialogs.Answer(Sub(f)
                                                Dim o_Form = CType(f, frmOptions)
                                                o_Form.chkPersistDatabaseFile.Checked = True
                                                Later(o_Form.btnCancel)
                                            End Sub)
                           h.Dialogs.Answer(DialogResult.No)
                           h.Click(R.T_BtnConfigureOptionsCaption)
                           ' Declining to save keeps PersistDatabaseFile false.
                           Assert.False(o.PersistDatabaseFile)
                           ' Restore Defaults then OK.
                           h.Dialogs.Answer(Sub(f)
                                                Dim o_Form = CType(f, frmOptions)
                                                ' Restore Defaults puts AccumulateAssets and
                                                ' FunnelTimelines back to true, and OK stores them.
                                                o_Form.btnRestoreDefaults.PerformClick()
                                                o_Form.btnOK.PerformClick()
                                            End Sub)
                           h.Click(R.T_BtnConfigureOptionsCaption)
                           Assert.True(o.AccumulateAssets)
                           Assert.True(o.FunnelTimelines)
                           Assert.True(Commons.f_ReadBooleanOption("FunnelTimelines", False))
                       Finally
                           ' Only the folder is put back here; the other options were left at the
                           ' defaults just restored.
                           o.DictionaryFolder = s_OldFolder
                       End Try
                   End Using
               End Sub)
    End Sub

    ''' <summary>Clicks once the dialog answer has returned, so a prompt it raises gets its own answer.</summary>
    Private Shared Sub Later(ByVal b As Button)
        ' BeginInvoke queues the click on the button's message loop, so it runs after the current
        ' answer has returned.
        b.BeginInvoke(New MethodInvoker(Sub() b.PerformClick()))
    End Sub

    Private Shared Function ComboOf(ByVal h As Host) As Mindjet.MindManager.Interop.Control
        ' If no ribbon control carries the command, this throws rather than returning Nothing, so
        ' a missing combo fails the test at once.
        Dim o_Cmd As Command = h.Cmd(R.T_CboDestinationCaption)
        For Each t As RibbonTab In h.App.Ribbon.Tabs
            For Each g As RibbonGroup In t.Groups
                For Each c As Mindjet.MindManager.Interop.Control In g.GroupControls
                    If c.Command Is o_Cmd Then Return c
                Next
            Next
        Next
        Throw New Exception("No destination combo")
    End Function

End Class
