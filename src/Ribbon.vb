' Builds the add-in's tab on the host application's ribbon and tears it down again, and answers
' the events of every command placed on it. p_InitialiseRibbon finds or creates the tab and its
' groups by URI, then creates each control through p_AddButton, p_AddCheckbox or p_AddComboBox,
' which all obtain their Command from p_GetCommand. p_DestroyTab removes children, parents, groups
' and finally the tab, clearing every field so a later p_InitialiseRibbon builds everything
' afresh. Each Command is held in a WithEvents field, so its UpdateState and Click events arrive
' at the handlers below, which read the shared o_G state (maps, options, task pane) and call o_E
' to act on the selected topics. p_InitialiseMenus and p_DestroyMenus do the same for three
' context-menu commands that have no ribbon control.
Imports Mindjet.MindManager.Interop
Imports System.ComponentModel

Module Ribbon

    ''' <summary>
    ''' Used both as the tab's URI and as the root of every group URI. Because f_GetRibbonTab looks
    ''' the tab up by this URI before creating one, a second initialisation finds the existing tab
    ''' instead of adding a duplicate. Other modules can read it because it is Friend.
    ''' </summary>
    Friend Const T_URIBase As String = "http://www.quavevikconsulting.com/uri/ResultsManager3"
    ''' <summary>
    ''' Group URIs are built by appending path-like segments to the tab URI. f_GetRibbonGroup
    ''' searches by URI before creating, so each group needs its own distinct segment or two groups
    ''' would resolve to the same object.
    ''' </summary>
    Private Const T_GroupURI As String = T_URIBase & "\group03"
    Private Const T_GroupActivityURI As String = T_GroupURI & "\activity"
    Private Const T_GroupQueryURI As String = T_GroupURI & "\query"
    Private Const T_GroupMapConfigURI As String = T_GroupURI & "\mapconfig"
    Private Const T_GroupAppConfigURI As String = T_GroupURI & "\appconfig"
    Private Const T_GrpHelpURI As String = T_GroupURI & "\help"
    Private Const T_GrpDebugURI As String = T_GroupURI & "\debug"
    ''' <summary>
    ''' Template for command IDs; p_GetCommand passes it to f_Format together with the running count
    ''' from f_CommandCount, so every command created in the process gets a different ID.
    ''' </summary>
    Friend Const T_CommandBase As String = "ResultsManager3.CMD.%1%"
    Friend Const T_ShortcutPreamble As String = "&"
    ''' <summary>
    ''' Sizing constants for the destination combo box. Width is five pixels per character of the
    ''' longest destination name plus ten; drop-down height is ten plus twenty-five per entry. For
    ''' example three entries whose longest name has 20 characters give a width of 5 * 20 + 10 = 110
    ''' and a height of 10 + 3 * 25 = 85.
    ''' </summary>
    Private Const N_CboWidthPadding As Single = 10
    Private Const N_CboPixelsPerChar As Single = 5
    Private Const N_CboHeightPadding As Single = 10
    Private Const N_CboPixelsPerRow As Single = 25

#Region " Ribbon elements "

    ''' <summary>
    ''' The tab found or created by p_InitialiseRibbon; p_DestroyTab deletes it and sets it back to
    ''' Nothing.
    ''' </summary>
    Private m_RibbonTab As ribbonTab = Nothing

    Private m_GrpActivity As RibbonGroup = Nothing

    ''' <summary>
    ''' Every ribbon item is a pair: a Control that sits on the ribbon and a WithEvents Command
    ''' whose UpdateState and Click events are handled below. The Control stays Nothing until
    ''' p_AddButton fills it, and p_AddButton only creates a control while its field is still
    ''' Nothing.
    ''' </summary>
    Private m_BtnActivityEdit1 As Control = Nothing
    Private WithEvents m_CmdActivityEdit1 As Command

    Private m_BtnActivityFinish1 As Control = Nothing
    Private WithEvents m_CmdActivityFinish1 As Command

    Private m_BtnActivityAdd As Control = Nothing
    Private WithEvents m_CmdActivityAdd As Command

    Private m_BtnActivityInsert As Control = Nothing
    Private WithEvents m_CmdActivityInsert As Command

    Private m_BtnActivityAction As Control = Nothing
    Private WithEvents m_CmdActivityAction As Command

    Private m_BtnActivityProject As Control = Nothing
    Private WithEvents m_CmdActivityProject As Command

    Private m_BtnActivitySubproject As Control = Nothing
    Private WithEvents m_CmdActivitySubproject As Command

    Private m_BtnActivityCommitted As Control = Nothing
    Private WithEvents m_CmdActivityCommitted As Command

    Private m_BtnActivitySomeday As Control = Nothing
    Private WithEvents m_CmdActivitySomeday As Command

    Private m_BtnActivityDeadline As Control = Nothing
    Private WithEvents m_CmdActivityDeadline As Command

    Private m_BtnActivityBlock As Control = Nothing
    Private WithEvents m_CmdActivityBlock As Command

    ''' <summary>
    ''' In this group Refresh is built as a two-part button; RefreshAll, RefreshSelected and
    ''' RefreshWithCaches are added beneath it rather than to the group.
    ''' </summary>
    Private m_GrpQuery As RibbonGroup = Nothing

    Private m_BtnQueryRefresh As Control = Nothing
    Private WithEvents m_CmdQueryRefresh As Command

    Private m_BtnQueryRefreshAll As Control = Nothing
    Private WithEvents m_CmdQueryRefreshAll As Command

    Private m_BtnQueryRefreshSelected As Control = Nothing
    Private WithEvents m_CmdQueryRefreshSelected As Command

    Private m_BtnQueryRefreshWithCaches As Control = Nothing
    Private WithEvents m_CmdQueryRefreshWithCaches As Command

    Private m_BtnQueryPublish As Control = Nothing
    Private WithEvents m_CmdQueryPublish As Command

    Private m_BtnQueryInsert As Control = Nothing
    Private WithEvents m_CmdQueryInsert As Command

    Private m_BtnQueryEdit As Control = Nothing
    Private WithEvents m_CmdQueryEdit As Command

    Private m_GrpMapConfig As RibbonGroup = Nothing

    Private m_BtnAddMarkers As Control = Nothing
    Private WithEvents m_CmdAddMarkers As Command

    ''' <summary>
    ''' The destination combo lists the entries of e_DashDestinationSelection in their enumeration
    ''' order; the handlers for m_CmdDestination depend on that order to map a selection back to a
    ''' destination.
    ''' </summary>
    Private m_CboDestination As Control = Nothing
    Private WithEvents m_CmdDestination As Command

    Private m_ChkIsSharedMap As Control = Nothing
    Private WithEvents m_CmdIsSharedMap As Command

    Private m_ChkScanJournals As Control = Nothing
    Private WithEvents m_CmdScanJournals As Command

    Private m_GrpAppConfig As RibbonGroup = Nothing

    Private m_BtnConfigureResources As Control = Nothing
    Private WithEvents m_CmdConfigureResources As Command

    Private m_BtnConfigureContexts As Control = Nothing
    Private WithEvents m_CmdConfigureContexts As Command

    Private m_BtnConfigureAreas As Control = Nothing
    Private WithEvents m_CmdConfigureAreas As Command

    Private m_BtnConfigureOptions As Control = Nothing
    Private WithEvents m_CmdConfigureOptions As Command

    ''' <summary>
    ''' Help and About are both two-part buttons; HelpFile, Purchase and Support sit under Help, and
    ''' AboutInfo, ReleaseNotes and SystemInfo under About.
    ''' </summary>
    Private m_GrpHelp As RibbonGroup = Nothing

    Private m_BtnHelp As Control = Nothing
    Private WithEvents m_CmdHelp As Command

    Private m_BtnHelpFile As Control = Nothing
    Private WithEvents m_CmdHelpFile As Command

    Private m_BtnPurchase As Control = Nothing
    Private WithEvents m_CmdPurchase As Command

    Private m_BtnSupport As Control = Nothing
    Private WithEvents m_CmdSupport As Command

    Private m_BtnTutorials As Control = Nothing
    Private WithEvents m_CmdTutorials As Command

    Private m_BtnAbout As Control = Nothing
    Private WithEvents m_CmdAbout As Command

    Private m_BtnAboutInfo As Control = Nothing
    Private WithEvents m_CmdAboutInfo As Command

    Private m_BtnReleaseNotes As Control = Nothing
    Private WithEvents m_CmdReleaseNotes As Command

    Private m_BtnSystemInfo As Control = Nothing
    Private WithEvents m_CmdSystemInfo As Command

    ''' <summary>
    ''' The diagnostics group and its ten commands exist only when the licence key has the
    ''' diagnostic role; otherwise these fields all stay Nothing and the destroy helpers skip them.
    ''' </summary>
    Private m_GrpDebug As ribbonGroup = Nothing

    Private m_BtnDebug As Control = Nothing
    Private WithEvents m_CmdDebug As Command

    Private m_BtnDebug1 As Control = Nothing
    Private WithEvents m_CmdDebug1 As Command

    Private m_BtnDebug2 As Control = Nothing
    Private WithEvents m_CmdDebug2 As Command

    Private m_BtnDebug3 As Control = Nothing
    Private WithEvents m_CmdDebug3 As Command

    Private m_BtnDebug4 As Control = Nothing
    Private WithEvents m_CmdDebug4 As Command

    Private m_BtnDebug5 As Control = Nothing
    Private WithEvents m_CmdDebug5 As Command

    Private m_BtnDebug6 As Control = Nothing
    Private WithEvents m_CmdDebug6 As Command

    Private m_BtnDebug7 As control = nothing
    Private WithEvents m_CmdDebug7 As Command

    Private m_BtnDebug8 As control = nothing
    Private WithEvents m_CmdDebug8 As Command

    Private m_BtnDebug9 As control = nothing
    Private WithEvents m_CmdDebug9 As Command

    Private m_BtnDebug10 As control = nothing
    Private WithEvents m_CmdDebug10 As Command

    ''' <summary>
    ''' Commands with no ribbon control, created by p_InitialiseMenus and shown on the topic context
    ''' menu.
    ''' </summary>
    Private WithEvents m_CmdActivityEdit2 As Command
    Private WithEvents m_CmdActivityFinish2 As Command
    Private WithEvents m_CmdQueryEdit2 As Command

#End Region
#Region " Initialisation and destruction "

    ' Dynamically decorate the tab
    Friend Sub p_InitialiseRibbon()
        ' Holds the current parent button while its children are added; it is reassigned before
        ' each set of children and cleared at the end.
        Dim m_Button As Control = Nothing
        ' Assigning Nothing to an Integer gives 0, so the tab is requested at index 0.
        Dim i_TabIndex As Integer = Nothing

        ' The tab caption comes from resources; because it is non-empty, f_GetRibbonTab will
        ' create the tab if the URI lookup finds none.
        m_RibbonTab = f_GetRibbonTab(T_URIBase, My.Resources.T_TabCaption, i_TabIndex)
        ' If the tab could neither be found nor created, no group or control is built and every
        ' field keeps its Nothing value.
        If m_RibbonTab IsNot Nothing Then
            ' Activity Group
            m_GrpActivity = f_GetRibbonGroup(m_RibbonTab, My.Resources.T_GrpActivityCaption, My.Resources.T_GrpActivityImage, T_GroupActivityURI)
            If m_GrpActivity IsNot Nothing Then
                ' Every activity command is a plain one-part button directly in the group; none of
                ' these ribbon commands is undoable.
                p_AddButton(m_CmdActivityEdit1, My.Resources.T_BtnActivityEditCaption, My.Resources.T_BtnActivityEditImage, My.Resources.T_BtnActivityEditTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityEdit1, False)
                p_AddButton(m_CmdActivityFinish1, My.Resources.T_BtnActivityFinishCaption, My.Resources.T_BtnActivityFinishImage, My.Resources.T_BtnActivityFinishTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityFinish1, False)
                p_AddButton(m_CmdActivityAdd, My.Resources.T_BtnActivityAddCaption, My.Resources.T_BtnActivityAddImage, My.Resources.T_BtnActivtyAddTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityAdd, False)
                p_AddButton(m_CmdActivityInsert, My.Resources.T_BtnActivityInsertCaption, My.Resources.T_BtnActivityInsertImage, My.Resources.T_BtnActivityInsertTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityInsert, False)
                p_AddButton(m_CmdActivityAction, My.Resources.T_BtnActivityActionCaption, My.Resources.T_BtnActivityActionImage, My.Resources.T_BtnActivityActionTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityAction, False)
                p_AddButton(m_CmdActivityProject, My.Resources.T_BtnActivityProjectCaption, My.Resources.T_BtnActivityProjectImage, My.Resources.T_BtnActivityProjectTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityProject, False)
                p_AddButton(m_CmdActivitySubproject, My.Resources.T_BtnActivitySubprojectCaption, My.Resources.T_BtnActivitySubprojectImage, My.Resources.T_BtnActivitySubprojectTip, False, m_GrpActivity, 0, Nothing, m_BtnActivitySubproject, False)
                p_AddButton(m_CmdActivityCommitted, My.Resources.T_BtnActivityCommittedCaption, My.Resources.T_BtnActivityCommittedImage, My.Resources.T_BtnActivityCommittedTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityCommitted, False)
                p_AddButton(m_CmdActivitySomeday, My.Resources.T_BtnActivitySomedayCaption, My.Resources.T_BtnActivitySomedayImage, My.Resources.T_BtnActivitySomedayTip, False, m_GrpActivity, 0, Nothing, m_BtnActivitySomeday, False)
                p_AddButton(m_CmdActivityDeadline, My.Resources.T_BtnActivityDeadlineCaption, My.Resources.T_BtnActivityDeadlineImage, My.Resources.T_BtnActivityDeadlineTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityDeadline, False)
                p_AddButton(m_CmdActivityBlock, My.Resources.T_BtnActivityBlockCaption, My.Resources.T_BtnActivityBlockImage, My.Resources.T_BtnActivityBlockTip, False, m_GrpActivity, 0, Nothing, m_BtnActivityBlock, False)
            End If
            m_GrpQuery = f_GetRibbonGroup(m_RibbonTab, My.Resources.T_GrpQueryCaption, My.Resources.T_GrpQueryImage, T_GroupQueryURI)
            If m_GrpQuery IsNot Nothing Then
                ' Refresh is created as a two-part button first, and only then copied into
                ' m_Button, because the next three calls need an existing parent to add their
                ' buttons to.
                p_AddButton(m_CmdQueryRefresh, My.Resources.T_BtnQueryRefreshCaption, My.Resources.T_BtnQueryRefreshImage, My.Resources.T_BtnQueryRefreshTip, True, m_GrpQuery, 0, Nothing, m_BtnQueryRefresh, False)
                m_Button = m_BtnQueryRefresh
                p_AddButton(m_CmdQueryRefreshAll, My.Resources.T_BtnQueryRefreshAllCaption, My.Resources.T_BtnQueryRefreshAllImage, My.Resources.T_BtnQueryRefreshAllTip, False, m_GrpQuery, 0, m_Button, m_BtnQueryRefreshAll, False)
                p_AddButton(m_CmdQueryRefreshSelected, My.Resources.T_BtnQueryRefreshSelectedCaption, My.Resources.T_BtnQueryRefreshSelectedImage, My.Resources.T_BtnQueryRefreshSelectedTip, False, m_GrpQuery, 0, m_Button, m_BtnQueryRefreshSelected, False)
                p_AddButton(m_CmdQueryRefreshWithCaches, My.Resources.T_BtnQueryRefreshWithCachesCaption, My.Resources.T_BtnQueryRefreshWithCachesImage, My.Resources.T_BtnQueryRefreshWithCachesTip, False, m_GrpQuery, 0, m_Button, m_BtnQueryRefreshWithCaches, False)
                ' Passing Nothing as parent returns to adding buttons directly to the group.
                p_AddButton(m_CmdQueryPublish, My.Resources.T_BtnQueryPublishCaption, My.Resources.T_BtnQueryPublishImage, My.Resources.T_BtnQueryPublishTip, False, m_GrpQuery, 0, Nothing, m_BtnQueryPublish, False)
                p_AddButton(m_CmdQueryInsert, My.Resources.T_BtnQueryInsertCaption, My.Resources.T_BtnQueryInsertImage, My.Resources.T_BtnQueryInsertTip, False, m_GrpQuery, 0, Nothing, m_BtnQueryInsert, False)
                p_AddButton(m_CmdQueryEdit, My.Resources.T_BtnQueryEditCaption, My.Resources.T_BtnQueryEditImage, My.Resources.T_BtnQueryEditTip, False, m_GrpQuery, 0, Nothing, m_BtnQueryEdit, False)
            End If
            m_GrpMapConfig = f_GetRibbonGroup(m_RibbonTab, My.Resources.T_GrpMapConfigCaption, My.Resources.T_GrpMapConfigImage, T_GroupMapConfigURI)
            If m_GrpMapConfig IsNot Nothing Then
                p_AddButton(m_CmdAddMarkers, My.Resources.T_BtnAddMarkersCaption, My.Resources.T_BtnAddMarkersImage, My.Resources.T_BtnAddMarkersTip, False, m_GrpMapConfig, 0, Nothing, m_BtnAddMarkers, False)
                ' Calculate max combobox width and height
                Dim n_CboWidth As Single
                ' The width starts at zero and keeps the largest per-name width; the height starts
                ' at the padding and grows by one row per entry regardless of name length.
                Dim n_CboMaxWidth As Single = 0
                Dim n_CboHeight As Single = N_CboHeightPadding
                For Each e_Destination As enumDashDestination In e_DashDestinationSelection
                    ' Character count times a fixed pixel width gives an estimate, not a measured
                    ' text width.
                    n_CboWidth = N_CboPixelsPerChar * f_DashDestinationToString(e_Destination).Length
                    If n_CboWidth > n_CboMaxWidth Then
                        n_CboMaxWidth = n_CboWidth
                    End If
                    n_CboHeight += N_CboPixelsPerRow
                Next e_Destination
                ' Padding is added once, after the widest name has been found.
                n_CboMaxWidth += N_CboWidthPadding
                ' CInt rounds the Single width to the nearest integer before the combo box is
                ' created.
                p_AddComboBox(m_CmdDestination, My.Resources.T_CboDestinationCaption, My.Resources.T_CboDestinationImage, My.Resources.T_CboDestinationTip, m_GrpMapConfig, m_CboDestination, CInt(n_CboMaxWidth), False)
                ' If p_AddComboBox could not create the control, m_CboDestination is still
                ' Nothing; the resulting exception is caught here and reported, and the checkboxes
                ' that follow are still added.
                Try
                    Dim i_Index As Integer = 0
                    For Each e_Destination As enumDashDestination In e_DashDestinationSelection
                        ' Items are added with indexes counted from zero in the same order as
                        ' e_DashDestinationSelection; p_CmdDestination_Click subtracts one from
                        ' the combo's current selection to get back into that same array.
                        m_CboDestination.AddItem(i_Index, f_DashDestinationToString(e_Destination))
                        i_Index += 1
                    Next e_Destination
                    ' Sets the drop-down height computed above so that all entries fit without
                    ' scrolling, by the row estimate.
                    m_CboDestination.DropDownHeight = CInt(n_CboHeight)
                Catch ex As Exception
                    p_HandleError("While initialising dashboard destination combo box", "Exception", ex)
                End Try
                ' Both checkboxes go straight into the map configuration group, after the combo
                ' box.
                p_AddCheckbox(m_CmdIsSharedMap, My.Resources.T_ChkIsSharedMapCaption, My.Resources.T_ChkIsSharedMapImage, My.Resources.T_ChkIsSharedMapTip, m_GrpMapConfig, m_ChkIsSharedMap, False)
                p_AddCheckbox(m_CmdScanJournals, My.Resources.T_ChkScanJournalsCaption, My.Resources.T_ChkScanJournalsImage, My.Resources.T_ChkScanJournalsTip, m_GrpMapConfig, m_ChkScanJournals, False)
            End If
            m_GrpAppConfig = f_GetRibbonGroup(m_RibbonTab, My.Resources.T_GrpAppConfigCaption, My.Resources.T_GrpAppConfigImage, T_GroupAppConfigURI)
            If m_GrpAppConfig IsNot Nothing Then
                p_AddButton(m_CmdConfigureResources, My.Resources.T_BtnConfigureResourcesCaption, My.Resources.T_BtnConfigureResourcesImage, My.Resources.T_BtnConfigureResourcesTip, False, m_GrpAppConfig, 0, Nothing, m_BtnConfigureResources, False)
                p_AddButton(m_CmdConfigureContexts, My.Resources.T_BtnConfigureContextsCaption, My.Resources.T_BtnConfigureContextsImage, My.Resources.T_BtnConfigureContextsTip, False, m_GrpAppConfig, 0, Nothing, m_BtnConfigureContexts, False)
                p_AddButton(m_CmdConfigureAreas, My.Resources.T_BtnConfigureAreasCaption, My.Resources.T_BtnConfigureAreasImage, My.Resources.T_BtnConfigureAreasTip, False, m_GrpAppConfig, 0, Nothing, m_BtnConfigureAreas, False)
                p_AddButton(m_CmdConfigureOptions, My.Resources.T_BtnConfigureOptionsCaption, My.Resources.T_BtnConfigureOptionsImage, My.Resources.T_BtnConfigureOptionsTip, False, m_GrpAppConfig, 0, Nothing, m_BtnConfigureOptions, False)
            End If
            m_GrpHelp = f_GetRibbonGroup(m_RibbonTab, My.Resources.T_GrpHelpCaption, My.Resources.T_GrpHelpImage, T_GrpHelpURI)
            If m_GrpHelp IsNot Nothing Then
                ' Help is the two-part parent for the next three buttons; Tutorials is passed
                ' Nothing and so sits in the group beside it.
                p_AddButton(m_CmdHelp, My.Resources.T_BtnHelpCaption, My.Resources.T_BtnHelpImage, My.Resources.T_BtnHelpTip, True, m_GrpHelp, 0, Nothing, m_BtnHelp, False)
                m_Button = m_BtnHelp
                p_AddButton(m_CmdHelpFile, My.Resources.T_BtnHelpFileCaption, My.Resources.T_BtnHelpFileImage, My.Resources.T_BtnHelpFileTip, False, m_GrpHelp, 0, m_Button, m_BtnHelpFile, False)
                p_AddButton(m_CmdPurchase, My.Resources.T_BtnPurchaseCaption, My.Resources.T_BtnPurchaseImage, My.Resources.T_BtnPurchaseTip, False, m_GrpHelp, 0, m_Button, m_BtnPurchase, False)
                p_AddButton(m_CmdSupport, My.Resources.T_BtnSupportCaption, My.Resources.T_BtnSupportImage, My.Resources.T_BtnSupportTip, False, m_GrpHelp, 0, m_Button, m_BtnSupport, False)
                p_AddButton(m_CmdTutorials, My.Resources.T_BtnTutorialsCaption, My.Resources.T_BtnTutorialsImage, My.Resources.T_BtnTutorialsTip, False, m_GrpHelp, 0, Nothing, m_BtnTutorials, False)
                ' About starts a second parent in the same group, and m_Button is switched to it
                ' before its children are added.
                p_AddButton(m_CmdAbout, My.Resources.T_BtnAboutCaption, My.Resources.T_BtnAboutImage, My.Resources.T_BtnAboutTip, True, m_GrpHelp, 0, Nothing, m_BtnAbout, False)
                m_Button = m_BtnAbout
                p_AddButton(m_CmdAboutInfo, My.Resources.T_BtnAboutInfoCaption, My.Resources.T_BtnAboutInfoImage, My.Resources.T_BtnAboutInfoTip, False, m_GrpHelp, 0, m_Button, m_BtnAboutInfo, False)
                p_AddButton(m_CmdReleaseNotes, My.Resources.T_BtnReleaseNotesCaption, My.Resources.T_BtnReleaseNotesImage, My.Resources.T_BtnReleaseNotesTip, False, m_GrpHelp, 0, m_Button, m_BtnReleaseNotes, False)
                p_AddButton(m_CmdSystemInfo, My.Resources.T_BtnSystemInfoCaption, My.Resources.T_BtnSystemInfoImage, My.Resources.T_BtnSystemInfoTip, False, m_GrpHelp, 0, m_Button, m_BtnSystemInfo, False)
            End If
            ' The diagnostics group needs both a licence and the diagnostic key role; IsLicensed
            ' is tested first so License is only read when a licence is present.
            If o_G.Options.IsLicensed Then
                If o_G.Options.License.KeyRole = clsLicense.enumKeyRole.kr_Diagnostic Then
                    ' The caption is a literal rather than a resource, and the group's collapsed
                    ' image reuses the debug button image.
                    m_GrpDebug = f_GetRibbonGroup(m_RibbonTab, "Diagnostics", My.Resources.T_BtnDebugImage, T_GrpDebugURI)
                    If m_GrpDebug IsNot Nothing Then
                        p_AddButton(m_CmdDebug, "Debug", My.Resources.T_BtnDebugImage, "Debug commands%lf%Debug", False, m_GrpDebug, 0, Nothing, m_BtnDebug, False)
                        ' The debug children name m_BtnDebug directly as their parent instead of
                        ' going through m_Button.
                        p_AddButton(m_CmdDebug1, "Dump o_G.SourceDocs", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug1, False)
                        p_AddButton(m_CmdDebug2, "Dump o_G.Maps", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug2, False)
                        p_AddButton(m_CmdDebug3, "Dump taskpane Treeview", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug3, False)
                        p_AddButton(m_CmdDebug4, "Dump o_G.Options", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug4, False)
                        p_AddButton(m_CmdDebug5, "Repeat PUI", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug5, False)
                        p_AddButton(m_CmdDebug6, "Dump clsDocLinks", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug6, False)
                        p_AddButton(m_CmdDebug7, "Dump o_G.Diagnostic", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug7, False)
                        p_AddButton(m_CmdDebug8, "Toggle o_G.Diagnostic.Events", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug8, False)
                        p_AddButton(m_CmdDebug9, "Toggle o_G.Diagnostic.Hyperlinks", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug9, False)
                        p_AddButton(m_CmdDebug10, "Toggle o_G.Diagnostic.MapReader", My.Resources.T_BtnDebugImage, "", False, m_GrpDebug, 0, m_BtnDebug, m_BtnDebug10, False)
                    End If
                End If
            End If
        End If
        ' Drops the last parent reference so the module keeps only the named fields.
        m_Button = Nothing
    End Sub

    ''' <summary>
    ''' Controls and groups are removed before the tab so that nothing is left pointing into a
    ''' deleted tab; the tab is deleted only if one was found or created.
    ''' </summary>
    Friend Sub p_DestroyTab()
        p_DestroyGroups()
        ' Destroy tab
        If m_RibbonTab IsNot Nothing Then
            m_RibbonTab.Delete()
            m_RibbonTab = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Within each group child buttons are deleted before their two-part parent, for example
    ''' RefreshAll, RefreshSelected and RefreshWithCaches before Refresh, and Debug1 to Debug10
    ''' before Debug; then the group itself goes. Fields that were never filled are Nothing and are
    ''' skipped by the helpers.
    ''' </summary>
    Private Sub p_DestroyGroups()
        p_DestroyButton(m_BtnActivityEdit1)
        p_DestroyCommand(m_CmdActivityEdit1)
        p_DestroyButton(m_BtnActivityFinish1)
        p_DestroyCommand(m_CmdActivityFinish1)
        p_DestroyButton(m_BtnActivityAdd)
        p_DestroyCommand(m_CmdActivityAdd)
        p_DestroyButton(m_BtnActivityInsert)
        p_DestroyCommand(m_CmdActivityInsert)
        p_DestroyButton(m_BtnActivityAction)
        p_DestroyCommand(m_CmdActivityAction)
        p_DestroyButton(m_BtnActivityProject)
        p_DestroyCommand(m_CmdActivityProject)
        p_DestroyButton(m_BtnActivitySubproject)
        p_DestroyCommand(m_CmdActivitySubproject)
        p_DestroyButton(m_BtnActivityCommitted)
        p_DestroyCommand(m_CmdActivityCommitted)
        p_DestroyButton(m_BtnActivitySomeday)
        p_DestroyCommand(m_CmdActivitySomeday)
        p_DestroyButton(m_BtnActivityDeadline)
        p_DestroyCommand(m_CmdActivityDeadline)
        p_DestroyButton(m_BtnActivityBlock)
        p_DestroyCommand(m_CmdActivityBlock)
        p_DestroyGroup(m_GrpActivity)

        p_DestroyButton(m_BtnQueryEdit)
        p_DestroyCommand(m_CmdQueryEdit)
        p_DestroyButton(m_BtnQueryInsert)
        p_DestroyCommand(m_CmdQueryInsert)
        p_DestroyButton(m_BtnQueryPublish)
        p_DestroyCommand(m_CmdQueryPublish)
        p_DestroyButton(m_BtnQueryRefreshAll)
        p_DestroyCommand(m_CmdQueryRefreshAll)
        p_DestroyButton(m_BtnQueryRefreshSelected)
        p_DestroyCommand(m_CmdQueryRefreshSelected)
        p_DestroyButton(m_BtnQueryRefreshWithCaches)
        p_DestroyCommand(m_CmdQueryRefreshWithCaches)
        p_DestroyButton(m_BtnQueryRefresh)
        p_DestroyCommand(m_CmdQueryRefresh)
        p_DestroyGroup(m_GrpQuery)

        p_DestroyButton(m_CboDestination)
        p_DestroyCommand(m_CmdDestination)
        p_DestroyButton(m_ChkIsSharedMap)
        p_DestroyCommand(m_CmdIsSharedMap)
        p_DestroyButton(m_ChkScanJournals)
        p_DestroyCommand(m_CmdScanJournals)
        p_DestroyButton(m_BtnAddMarkers)
        p_DestroyCommand(m_CmdAddMarkers)
        p_DestroyGroup(m_GrpMapConfig)

        p_DestroyButton(m_BtnConfigureResources)
        p_DestroyCommand(m_CmdConfigureResources)
        p_DestroyButton(m_BtnConfigureContexts)
        p_DestroyCommand(m_CmdConfigureContexts)
        p_DestroyButton(m_BtnConfigureAreas)
        p_DestroyCommand(m_CmdConfigureAreas)
        p_DestroyButton(m_BtnConfigureOptions)
        p_DestroyCommand(m_CmdConfigureOptions)
        p_DestroyGroup(m_GrpAppConfig)

        p_DestroyButton(m_BtnHelpFile)
        p_DestroyCommand(m_CmdHelpFile)
        p_DestroyButton(m_BtnPurchase)
        p_DestroyCommand(m_CmdPurchase)
        p_DestroyButton(m_BtnSupport)
        p_DestroyCommand(m_CmdSupport)
        p_DestroyButton(m_BtnHelp)
        p_DestroyCommand(m_CmdHelp)
        p_DestroyButton(m_BtnTutorials)
        p_DestroyCommand(m_CmdTutorials)
        p_DestroyButton(m_BtnAboutInfo)
        p_DestroyCommand(m_CmdAboutInfo)
        p_DestroyButton(m_BtnReleaseNotes)
        p_DestroyCommand(m_CmdReleaseNotes)
        p_DestroyButton(m_BtnSystemInfo)
        p_DestroyCommand(m_CmdSystemInfo)
        p_DestroyButton(m_BtnAbout)
        p_DestroyCommand(m_CmdAbout)
        p_DestroyGroup(m_GrpHelp)

        p_DestroyButton(m_BtnDebug1)
        p_DestroyCommand(m_CmdDebug1)
        p_DestroyButton(m_BtnDebug2)
        p_DestroyCommand(m_CmdDebug2)
        p_DestroyButton(m_BtnDebug3)
        p_DestroyCommand(m_CmdDebug3)
        p_DestroyButton(m_BtnDebug4)
        p_DestroyCommand(m_CmdDebug4)
        p_DestroyButton(m_BtnDebug5)
        p_DestroyCommand(m_CmdDebug5)
        p_DestroyButton(m_BtnDebug6)
        p_DestroyCommand(m_CmdDebug6)
        p_DestroyButton(m_BtnDebug7)
        p_DestroyCommand(m_CmdDebug7)
        p_DestroyButton(m_BtnDebug8)
        p_DestroyCommand(m_CmdDebug8)
        p_DestroyButton(m_BtnDebug9)
        p_DestroyCommand(m_CmdDebug9)
        p_DestroyButton(m_BtnDebug10)
        p_DestroyCommand(m_CmdDebug10)
        p_DestroyButton(m_BtnDebug)
        p_DestroyCommand(m_CmdDebug)
        p_DestroyGroup(m_GrpDebug)
    End Sub

    ''' <summary>
    ''' Taken ByRef so the caller's field is cleared. A failed Delete is reported with the group's
    ''' display name, and the field is still set to Nothing, so a later initialisation creates a new
    ''' group.
    ''' </summary>
    Private Sub p_DestroyGroup(ByRef m_Group As RibbonGroup)
        If m_Group IsNot Nothing Then
            Try
                m_Group.Delete()
            Catch ex As Exception
                p_HandleError("While deleting Tab Group", m_Group.DisplayName, ex)
            End Try
            m_Group = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Same pattern as p_DestroyGroup for a single control: delete, report any failure with the
    ''' caption, and clear the field in every case.
    ''' </summary>
    Private Sub p_DestroyButton(ByRef m_Button As control)
        If m_Button IsNot Nothing Then
            Try
                m_Button.Delete()
            Catch ex As Exception
                p_HandleError("While deleting button", m_Button.Caption, ex)
            End Try
            m_Button = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Setting the field to Nothing detaches the WithEvents handlers from the old command and makes
    ''' the next p_GetCommand on this field create a new command with a new ID.
    ''' </summary>
    Private Sub p_DestroyCommand(ByRef m_Command As Command)
        If m_Command IsNot Nothing Then
            m_Command = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Lookup by URI comes first; a new tab is added only when none is found and a caption was
    ''' supplied, so calling with the default empty caption makes this a find-only operation.
    ''' Failures in either step are reported and give Nothing.
    ''' </summary>
    Private Function f_GetRibbonTab _
        (ByVal s_URI As String _
        , Optional ByVal s_Caption As String = "" _
        , Optional ByVal i_Index As Integer = 0) _
        As ribbonTab
        Dim m_Tab As ribbonTab = Nothing
        Try
            m_Tab = m_MindManager.Ribbon.Tabs.FindRibbonTabByUri(s_URI)
        Catch ex As Exception
            p_HandleError("While searching for RibbonTab", s_Caption & "(" & s_URI & ")", ex)
            m_Tab = Nothing
        End Try
        ' Both operands of And are always evaluated, so s_Caption must not be Nothing; the
        ' empty-string default meets that.
        If (m_Tab Is Nothing) And (s_Caption.Length > 0) Then
            Try
                m_Tab = m_MindManager.Ribbon.Tabs.Add _
                    (i_Index _
                    , f_Format(s_Caption) _
                    , s_URI)
            Catch ex As Exception
                p_HandleError("While creating RibbonTab", f_Format(s_Caption) & "(" & s_URI & ")", ex)
                m_Tab = Nothing
            End Try
        End If
        Return m_Tab
    End Function

    ''' <summary>
    ''' Works like f_GetRibbonTab but inside a given tab: returns Nothing when the tab is Nothing,
    ''' otherwise finds the group by URI and creates it only when it is missing and the caption is
    ''' non-empty, with the collapsed image resolved through f_GetImagePath.
    ''' </summary>
    Private Function f_GetRibbonGroup _
        (ByVal m_Tab As ribbonTab _
        , ByVal s_Caption As String _
        , ByVal s_CollapsedImage As String _
        , ByVal s_URI As String _
        , Optional ByVal i_Index As Integer = 0) _
        As RibbonGroup
        Dim m_Group As RibbonGroup = Nothing
        If m_Tab IsNot Nothing Then
            Try
                m_Group = m_Tab.Groups.FindRibbonGroupByUri(s_URI)
            Catch ex As Exception
                p_HandleError("While searching for RibbonGroup", f_Format(s_Caption) & "(" & s_URI & ")", ex)
            End Try
            If (m_Group Is Nothing) And (s_Caption.Length > 0) Then
                Try
                    m_Group = m_Tab.Groups.Add _
                        (i_Index _
                        , f_Format(s_Caption) _
                        , s_URI _
                        , f_GetImagePath(s_CollapsedImage))
                Catch ex As Exception
                    p_HandleError("While creating RibbonGroup", f_Format(s_Caption) & "(" & s_URI & ")", ex)
                End Try
            End If
        End If
        ' The result is returned by assigning to the function name; clearing the local afterwards
        ' does not affect it.
        f_GetRibbonGroup = m_Group
        m_Group = Nothing
    End Function

    ''' <summary>
    ''' Ensures the command exists, then creates the control only if the field is still Nothing, so
    ''' existing buttons are left as they are. A parent button takes precedence: with a parent,
    ''' b_2Part is ignored and a plain button is added to the parent's Controls; without one, the
    ''' button goes into the group as two-part or plain. Any exception, including a Nothing group,
    ''' is caught and reported with the caption, leaving m_Button as it was.
    ''' </summary>
    Private Sub p_AddButton _
        (ByRef m_Command As Command _
        , ByVal s_Caption As String _
        , ByVal s_Image As String _
        , ByVal s_Tip As String _
        , ByVal b_2Part As Boolean _
        , ByVal m_Group As RibbonGroup _
        , ByVal i_Index As Integer _
        , ByRef m_ParentButton As control _
        , ByRef m_Button As control _
        , ByVal b_IsUndoable As Boolean)
        Try
            p_GetCommand(m_Command, s_Caption, s_Tip, s_Image, b_IsUndoable)
            If (m_Command IsNot Nothing) AndAlso (m_Button Is Nothing) Then
                If m_ParentButton Is Nothing Then
                    If b_2Part Then
                        m_Button = m_Group.GroupControls.AddTwoPartButton(m_Command, i_Index)
                    Else
                        m_Button = m_Group.GroupControls.AddButton(m_Command, i_Index)
                    End If
                Else
                    m_Button = m_ParentButton.Controls.AddButton(m_Command, i_Index)
                End If
            End If
        Catch ex As Exception
            p_HandleError("While creating Group Button", s_Caption, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like p_AddButton but always a checkbox at index 0 in the group. The p_GetCommand call sits
    ''' outside the Try, so only the AddCheckbox step is caught here.
    ''' </summary>
    Private Sub p_AddCheckbox _
        (ByRef m_Command As Command _
        , ByVal s_Caption As String _
        , ByVal s_Image As String _
        , ByVal s_Tip As String _
        , ByVal m_Group As RibbonGroup _
        , ByRef m_Control As control _
        , ByVal b_IsUndoable As Boolean)
        p_GetCommand(m_Command, s_Caption, s_Tip, s_Image, b_IsUndoable)
        If (m_Command IsNot Nothing) AndAlso (m_Control Is Nothing) Then
            Try
                m_Control = m_Group.GroupControls.AddCheckbox _
                    (m_Command _
                    , 0 _
                    )
            Catch ex As Exception
                p_HandleError("While creating Group Checkbox", f_Format(s_Caption), ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Creates a combo box of the given pixel width at index 0, under the same only-if-Nothing
    ''' rule; the items are added afterwards by the caller.
    ''' </summary>
    Private Sub p_AddComboBox _
        (ByRef m_Command As Command _
        , ByVal s_Caption As String _
        , ByVal s_Image As String _
        , ByVal s_Tip As String _
        , ByVal m_Group As RibbonGroup _
        , ByRef m_Control As control _
        , ByVal i_Width As Integer _
        , ByVal b_IsUndoable As Boolean)
        p_GetCommand(m_Command, s_Caption, s_Tip, s_Image, b_IsUndoable)
        If (m_Command IsNot Nothing) AndAlso (m_Control Is Nothing) Then
            Try
                m_Control = m_Group.GroupControls.AddComboBoxControl _
                    (m_Command _
                    , i_Width _
                    , 0 _
                    )
            Catch ex As Exception
                p_HandleError("While creating Group Checkbox", s_Caption, ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Creates and configures a command only when the field is Nothing; an existing command is
    ''' returned untouched, with its old caption, tip and image. Caption, undo setting, tooltip and
    ''' image are each applied only when their string is non-empty. Every caller in this module
    ''' passes b_IsUndoable as False, so the undo caption branch is not reached from here.
    ''' </summary>
    Friend Sub p_GetCommand _
        (ByRef m_Command As Command _
        , ByVal s_Caption As String _
        , ByVal s_Tip As String _
        , ByVal s_Image As String _
        , ByVal b_IsUndoable As Boolean _
        )
        If m_Command Is Nothing Then
            ' The ID is the command template filled with the next value of the process-wide
            ' counter.
            Dim s_ID As String = f_Format(T_CommandBase, f_CommandCount())
            Try
                m_Command = m_MindManager.Commands.Add("ResultsManager3.Connect", s_ID)
            Catch ex As Exception
                ' On failure the field is explicitly reset to Nothing, so the configuration block
                ' below is skipped and callers see no command.
                m_Command = Nothing
                p_HandleError("While creating Command " & s_ID, s_Caption, ex)
            End Try
            If m_Command IsNot Nothing Then
                ' IsUndoable is set only together with a caption; a command created with an empty
                ' caption keeps its default undo setting.
                If s_Caption.Length > 0 Then
                    m_Command.Caption = f_Format(s_Caption)
                    m_Command.IsUndoable = b_IsUndoable
                    If b_IsUndoable Then
                        m_Command.UndoCaption = f_Format(f_TipToUndoCaption(s_Tip))
                    End If
                End If
                If s_Tip.Length > 0 Then
                    m_Command.Tooltip = f_Format(s_Tip)
                End If
                If s_Image.Length > 0 Then
                    p_SetCmdImage(m_Command, s_Image)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Static counter keeps its value for the lifetime of the process and is never reset, so
    ''' commands recreated after p_DestroyTab get IDs that differ from the earlier ones; the first
    ''' call returns "1", the next "2".
    ''' </summary>
    Private Function f_CommandCount() As String
        Static i_Count As Integer = 0
        i_Count += 1
        Return i_Count.ToString
    End Function

    ' TO extract part of tip to use as command undo caption
    Private Function f_TipToUndoCaption(ByVal s_Tip As String) As String
        Dim n_Detail As Integer
        ' Replace linebreaks with spaces
        s_Tip = s_Tip.Replace(T_CR, " ")
        ' Detail follows linefeed delimiter
        If s_Tip.Contains(T_LF) Then
            n_Detail = s_Tip.IndexOf(T_LF) + T_LF.Length
            s_Tip = s_Tip.Substring(n_Detail)
        End If
        Return s_Tip
    End Function

    ''' <summary>
    ''' Cuts a caption at the first vbLf, then at the first T_LF in what remains, keeping only the
    ''' text before it. For "Edit" followed by vbLf and a shortcut, the result is "Edit". Because
    ''' the test is n_Pos &gt; 0, a delimiter at position 0 leaves the caption unchanged.
    ''' </summary>
    Friend Function f_CropShortcut(ByVal s_Caption As String) As String
        Dim n_Pos As Integer
        Dim s_Delimiters() As String = {vbLf, _
            T_LF}
        For Each s_Delimiter In s_Delimiters
            n_Pos = s_Caption.IndexOf(s_Delimiter)
            If n_Pos > 0 Then
                s_Caption = s_Caption.Substring(0, n_Pos)
            End If
        Next
        Return s_Caption

    End Function

    ''' <summary>
    ''' Names that do not begin with T_LargeImage are joined to the image folder with Path.Combine
    ''' and used as the small image only. Names that do begin with it set the large image and derive
    ''' the small image by replacing T_LargeImage with T_SmallImage in the name.
    ''' </summary>
    Friend Sub p_SetCmdImage(ByRef m_Command As Command, ByVal s_Image As String)
        If Not s_Image.StartsWith(T_LargeImage) Then
            m_Command.ImagePath = IO.Path.Combine(f_ImageBase, s_Image)
        Else
            If s_Image.Length > 0 Then
                m_Command.LargeImagePath = _
                    f_GetImagePath(s_Image)
                m_Command.ImagePath = _
                    f_GetImagePath(s_Image.Replace(T_LargeImage, T_SmallImage))
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty name maps to an empty path so no image is set; otherwise the name is appended to
    ''' the image folder, which f_ImageBase returns with a trailing separator so plain concatenation
    ''' works.
    ''' </summary>
    Friend Function f_GetImagePath(ByVal s_Image As String) As String
        Dim s_Path As String

        If s_Image.Length = 0 Then
            s_Path = ""
        Else
            s_Path = f_ImageBase() & s_Image
        End If
        Return s_Path
    End Function

    ''' <summary>
    ''' The Static variable caches the absolute path of the Images folder next to the assembly; it
    ''' is computed on the first call and reused afterwards.
    ''' </summary>
    Friend Function f_ImageBase() As String
        Static s_ImageBase As String = String.Empty

        If s_ImageBase.Length = 0 Then
            s_ImageBase = IO.Path.GetFullPath(IO.Path.Combine( _
                f_GetAssemblyPath, "Images\"))
        End If
        Return s_ImageBase
    End Function

    ''' <summary>
    ''' The path is resolved inside the Try so that failures in f_GetImagePath are also reported; on
    ''' any error the result is Nothing and the caller must test for it. A returned Bitmap belongs
    ''' to the caller.
    ''' </summary>
    Friend Function f_BitmapFromFile(ByVal s_File As String) As Drawing.Bitmap
        Dim o_Bitmap As Drawing.Bitmap
        Dim s_Path As String = ""
        Try
            s_Path = f_GetImagePath(s_File)
            o_Bitmap = New Drawing.Bitmap(s_Path)
        Catch ex As Exception
            p_HandleError("While creating bitmap from image", f_Format("File=%1%, Path=%2%", s_File, s_Path), ex)
            o_Bitmap = Nothing
        End Try
        Return o_Bitmap

    End Function

    ''' <summary>
    ''' Each command is created without a ribbon control and registered as a dynamic topic
    ''' context-menu item; SetDynamicMenu is called only when the command was created. An exception
    ''' anywhere stops the remaining registrations and is not reported.
    ''' </summary>
    Friend Sub p_InitialiseMenus()
        ' Create custom commands with no ribbon control for shortcut menus
        Try
            p_GetCommand(m_CmdActivityEdit2 _
                , My.Resources.T_MenuActivityEditCaption _
                , My.Resources.T_MenuActivityEditTip _
                , My.Resources.T_MenuActivityEditImage _
                , False)
            If m_CmdActivityEdit2 IsNot Nothing Then
                m_CmdActivityEdit2.SetDynamicMenu( _
                    MmDynamicMenu.mmDynamicMenuContextTopic, False)
            End If

            p_GetCommand(m_CmdActivityFinish2 _
                , My.Resources.T_MenuActivityFinishCaption _
                , My.Resources.T_MenuActivityFinishTip _
                , My.Resources.T_MenuActivityFinishImage _
                , False)
            If m_CmdActivityFinish2 IsNot Nothing Then
                m_CmdActivityFinish2.SetDynamicMenu( _
                    MmDynamicMenu.mmDynamicMenuContextTopic, False)
            End If

            p_GetCommand(m_CmdQueryEdit2 _
                , f_Format(My.Resources.T_MenuQueryEditCaption) _
                , My.Resources.T_MenuQueryEditTip _
                , My.Resources.T_MenuQueryEditImage _
                , False)
            If m_CmdQueryEdit2 IsNot Nothing Then
                m_CmdQueryEdit2.SetDynamicMenu( _
                    MmDynamicMenu.mmDynamicMenuContextTopic, False)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the three context-menu command fields, detaching their event handlers; the next
    ''' p_InitialiseMenus creates new commands with new IDs.
    ''' </summary>
    Friend Sub p_DestroyMenus()
        p_DestroyCommand(m_CmdActivityEdit2)
        p_DestroyCommand(m_CmdActivityFinish2)
        p_DestroyCommand(m_CmdQueryEdit2)
    End Sub

#End Region
#Region " Command Actions "

    ''' <summary>
    ''' Enabled when the active map's selection can be edited as an activity; shown checked while
    ''' the task pane exists and is activated, so the button reflects the pane's state.
    ''' </summary>
    Private Sub p_CmdActivityEdit1_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdActivityEdit1.UpdateState
        b_Enabled = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanEditActivity
        End If
        b_Checked = False
        If o_G.HasRMPane Then
            b_Checked = o_G.RMPane.Activated
        End If
    End Sub


    ''' <summary>
    ''' Passes no TriState, so p_ActivateTaskPane treats the click as a toggle of the activity
    ''' editor page.
    ''' </summary>
    Private Sub p_CmdActivityEdit1_Click() Handles m_CmdActivityEdit1.Click
        If f_HasValidLicense(True) Then
            p_ActivateTaskPane(clsRMPane.enumTaskPanePage.tpp_ActivityEditor)
        End If
    End Sub

    ''' <summary>
    ''' With TriState.True the pane is activated and shown; the activity editor page also receives a
    ''' document-activated notice for the active map so it loads the current selection, the
    ''' dashboard page is simply selected, and any other page leaves ActivePage unchanged.
    ''' TriState.False only clears Activated. The default toggles: if the requested page is already
    ''' active the call repeats with the opposite of the pane's visibility, otherwise with True. For
    ''' example, with the editor page active and visible, a default call becomes False and
    ''' deactivates the pane.
    ''' </summary>
    Friend Sub p_ActivateTaskPane(ByVal e_ActivePage As clsRMPane.enumTaskPanePage, Optional ByVal b_Show As TriState = TriState.UseDefault)
        Select Case b_Show
            Case TriState.True
                o_G.RMPane.Activated = True
                o_G.RMPane.Visible = True
                Select Case e_ActivePage
                    Case clsRMPane.enumTaskPanePage.tpp_ActivityEditor
                        o_G.RMPane.ActivePage = e_ActivePage
                        o_G.RMPane.Notify(o_G.Maps.ActiveMap, clsMap.enumMapNotification.edn_DocumentActivated, Nothing)
                    Case clsRMPane.enumTaskPanePage.tpp_Dashboard
                        o_G.RMPane.ActivePage = e_ActivePage
                End Select
            Case TriState.False
                o_G.RMPane.Activated = False
            Case Else
                ' The recursive call always passes True or False, so recursion is at most one
                ' level deep.
                If o_G.RMPane.ActivePage = e_ActivePage Then
                    p_ActivateTaskPane(e_ActivePage, f_BoolToTristate(Not (o_G.RMPane.Visible)))
                Else
                    p_ActivateTaskPane(e_ActivePage, TriState.True)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Enabled only when the selection can be finished; never shown checked.
    ''' </summary>
    Private Sub p_CmdActivityFinish1_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdActivityFinish1.UpdateState
        b_Enabled = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanFinishActivity
        End If
        b_Checked = False
    End Sub

    Private Sub p_CmdActivityFinish1_Click() Handles m_CmdActivityFinish1.Click
        If f_HasValidLicense(True) Then
            p_CmdActivityFinish(False)
        End If
    End Sub

    ''' <summary>
    ''' Finishes the selected activities, optionally a whole tree. The licence is checked again here
    ''' because context-menu and other callers reach this method directly. When b_Cancel is True the
    ''' tree question is never asked and each selected topic is passed to p_FinishTopic with the
    ''' cancel flag.
    ''' </summary>
    Friend Sub p_CmdActivityFinish(ByVal b_Cancel As Boolean)
        If o_G.Options.IsLicensed Then
            If (o_G.Maps.ActiveMap IsNot Nothing) AndAlso (o_G.Maps.ActiveMap.Selection.CanFinishActivity) Then
                Dim m_SelectedTopic As Topic = Nothing, l_SelectedTopic As Topic
                Dim m_Selection As New List(Of Topic)
                o_G.Maps.ActiveMap.Selection.GetSelectedTopics(m_Selection)
                ' A tree can only be offered for a single selected topic; with several topics
                ' m_SelectedTopic stays Nothing and each is finished individually.
                If m_Selection.Count = 1 Then
                    m_SelectedTopic = m_Selection(0)
                End If
                Dim FinishTree As Boolean = False
                ' The defaults mean that, without the question being asked, FinishNode stays True
                ' and every selected topic is finished one by one.
                Dim FinishNode As Boolean = True
                If Not b_Cancel AndAlso m_SelectedTopic IsNot Nothing AndAlso f_IsAFinishableTree(m_SelectedTopic, True) Then
                    ' Selected activity has tasked successor topics
                    Select Case MsgBox("Also finish predecessor activities in the tree below?", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, My.Resources.T_AppNameShort)
                        Case Microsoft.VisualBasic.MsgBoxResult.Yes
                            FinishTree = True
                            FinishNode = False
                        Case Microsoft.VisualBasic.MsgBoxResult.No
                            FinishNode = True
                        Case Else
                            FinishTree = False
                            FinishNode = False
                    End Select
                End If
                ' A tree finish replaces the per-topic loop entirely and carries whether the root
                ' topic recurs, from f_IsARecurringTask.
                If FinishTree Then
                    p_FinishTree(m_SelectedTopic, f_IsARecurringTask(m_SelectedTopic))
                Else
                    If FinishNode Then
                        For Each l_SelectedTopic In m_Selection
                            p_FinishTopic(l_SelectedTopic, b_Cancel, False)
                        Next
                    End If
                End If
                ' The list filled by GetSelectedTopics is handed back to ClearSelectedTopicList;
                ' every selection handler in this module follows the same pairing.
                o_G.Maps.ActiveMap.Selection.ClearSelectedTopicList(m_Selection)
                m_Selection = Nothing
                m_SelectedTopic = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled when the selection allows adding an activity; never checked.
    ''' </summary>
    Private Sub p_CmdActivityAdd_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdActivityAdd.UpdateState
        b_Enabled = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanAddActivity
        End If
        b_Checked = False
    End Sub

    ''' <summary>
    ''' Adds the new activity and then opens the activity editor on it.
    ''' </summary>
    Private Sub p_CmdActivityAdd_Click() Handles m_CmdActivityAdd.Click
        If f_HasValidLicense(True) Then
            p_CmdActionAdd(True)
        End If
    End Sub

    ''' <summary>
    ''' Adds a new action as a sibling of the primary topic: the new topic is created under the
    ''' selected topic's parent. Central and floating topics are excluded, so a parent is always
    ''' present when ParentTopic is used. Setting Complete to 0 gives the new topic a task at zero
    ''' progress, and the deferred selection moves focus to it once the current command completes.
    ''' </summary>
    Friend Sub p_CmdActionAdd(ByVal b_ActivateTaskPane As Boolean)
        If o_G.Options.IsLicensed Then
            If o_G.Maps.ActiveMap IsNot Nothing Then
                Dim m_SelectedTopic As Topic = o_G.Maps.ActiveMap.Selection.PrimaryTopic
                If m_SelectedTopic IsNot Nothing Then
                    If (Not m_SelectedTopic.IsCentralTopic And Not m_SelectedTopic.IsFloatingTopic) Then
                        ' The variable is reused to hold the new topic, which is what the deferred
                        ' selection and task pane then act on.
                        m_SelectedTopic = m_SelectedTopic.ParentTopic.AddSubTopic(My.Resources.T_colProjTypeAction)
                        m_SelectedTopic.Task.Complete = 0
                        p_SetDeferredSelection(m_SelectedTopic)
                        If b_ActivateTaskPane Then
                            p_ActivateTaskPane(clsRMPane.enumTaskPanePage.tpp_ActivityEditor, TriState.True)
                        End If
                    End If
                    m_SelectedTopic = Nothing
                End If
            End If
        End If
    End Sub

    Private Sub p_CmdActivityInsert_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdActivityInsert.UpdateState
        b_Enabled = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanInsertActivity
        End If
        b_Checked = False
    End Sub

    Private Sub p_CmdActivityInsert_Click() Handles m_CmdActivityInsert.Click
        If f_HasValidLicense(True) Then
            p_CmdActionInsert(True)
        End If
    End Sub

    ''' <summary>
    ''' Same as p_CmdActionAdd except the new action becomes a child of the primary topic, so it
    ''' also works on central and floating topics.
    ''' </summary>
    Friend Sub p_CmdActionInsert(ByVal b_ActivateTaskPane As Boolean)
        If o_G.Options.IsLicensed Then
            If o_G.Maps.ActiveMap IsNot Nothing Then
                Dim m_SelectedTopic As Topic = o_G.Maps.ActiveMap.Selection.PrimaryTopic
                If m_SelectedTopic IsNot Nothing Then
                    m_SelectedTopic = m_SelectedTopic.AddSubtopic(My.Resources.T_colProjTypeAction)
                    m_SelectedTopic.Task.Complete = 0
                    p_SetDeferredSelection(m_SelectedTopic)
                    If b_ActivateTaskPane Then
                        p_ActivateTaskPane(clsRMPane.enumTaskPanePage.tpp_ActivityEditor, TriState.True)
                    End If
                    m_SelectedTopic = Nothing
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The Action button uses the general activity-edit test; Project and Subproject have no
    ''' UpdateState handler in this module.
    ''' </summary>
    Private Sub p_CmdActivityAction_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdActivityAction.UpdateState
        b_Enabled = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanEditActivity
        End If
        b_Checked = False
    End Sub

    Private Sub p_CmdActivityAction_Click() Handles m_CmdActivityAction.Click
        p_CmdActivityVCOType(clsVCO.enumVCOType.vct_Action)
    End Sub

    Private Sub p_CmdActivityProject_Click() Handles m_CmdActivityProject.Click
        p_CmdActivityVCOType(clsVCO.enumVCOType.vct_Project)
    End Sub

    Private Sub p_CmdActivitySubproject_Click() Handles m_CmdActivitySubproject.Click
        p_CmdActivityVCOType(clsVCO.enumVCOType.vct_Subproject)
    End Sub


    ''' <summary>
    ''' Toggles the activity type of the whole selection. ReadVCOType reports the selection's
    ''' current type; if it already equals the target, the click steps back: Action becomes Journal,
    ''' Project or Subproject becomes Action; otherwise the target is applied. For example, a
    ''' selection of projects with Project clicked becomes actions, and a selection of actions with
    ''' Project clicked becomes projects. Nothing is written unless the read succeeded.
    ''' </summary>
    Private Sub p_CmdActivityVCOType(ByVal e_TargetType As clsVCO.enumVCOType)
        If f_HasValidLicense(True) _
        AndAlso o_G.Maps.HasActiveMap _
        AndAlso o_G.Maps.ActiveMap.Selection.CanEditActivity Then
            Dim m_Topics As New List(Of Topic)
            Dim b_Disparity As Boolean = False
            Dim b_ReadOK As Boolean = False
            Dim e_NewType As clsVCO.enumVCOType = clsVCO.enumVCOType.vct_None
            o_G.Maps.ActiveMap.Selection.GetSelectedTopics(m_Topics)
            o_E.ReadVCOType(m_Topics, b_Disparity, b_ReadOK, e_NewType)
            If b_ReadOK Then
                ' Other target types leave e_NewType as read, so the write reapplies the current
                ' type.
                Select Case e_TargetType
                    Case clsVCO.enumVCOType.vct_Action
                        If e_NewType = e_TargetType Then
                            e_NewType = clsVCO.enumVCOType.vct_Journal
                        Else
                            e_NewType = e_TargetType
                        End If
                    Case clsVCO.enumVCOType.vct_Project, clsVCO.enumVCOType.vct_Subproject
                        If e_NewType = e_TargetType Then
                            e_NewType = clsVCO.enumVCOType.vct_Action
                        Else
                            e_NewType = e_TargetType
                        End If
                End Select
                o_E.WriteVCOType(o_G.Maps.ActiveMap, m_Topics, e_NewType)
            End If
            o_G.Maps.ActiveMap.Selection.ClearSelectedTopicList(m_Topics)
            m_Topics = Nothing
        End If
    End Sub


    Private Sub p_CmdActivityCommitted_Click() Handles m_CmdActivityCommitted.Click
        p_CmdActivityCommitted(TriState.True)
    End Sub

    Private Sub p_CmdActivitySomeday_Click() Handles m_CmdActivitySomeday.Click
        p_CmdActivityCommitted(TriState.False)
    End Sub

    ''' <summary>
    ''' Toggles the committed state across the selection using a TriState: True is committed, False
    ''' is someday, UseDefault clears it. If the selection already has the target value, the click
    ''' resets it to UseDefault; otherwise the target is written. For example, a someday selection
    ''' clicked with Someday becomes UseDefault, and with Committed becomes True.
    ''' </summary>
    Private Sub p_CmdActivityCommitted(ByVal b_TargetCommitted As TriState)
        If f_HasValidLicense(True) _
        AndAlso o_G.Maps.HasActiveMap _
        AndAlso o_G.Maps.ActiveMap.Selection.CanEditActivity Then
            Dim m_Topics As New List(Of Topic)
            Dim b_Disparity As Boolean = False
            Dim b_ReadOK As Boolean = False
            Dim b_NewCommitted As TriState = TriState.UseDefault
            o_G.Maps.ActiveMap.Selection.GetSelectedTopics(m_Topics)
            o_E.ReadCommitted(m_Topics, b_Disparity, b_ReadOK, b_NewCommitted)
            If b_ReadOK Then
                If b_NewCommitted = b_TargetCommitted Then
                    b_NewCommitted = TriState.UseDefault
                Else
                    b_NewCommitted = b_TargetCommitted
                End If
                o_E.WriteCommitted(o_G.Maps.ActiveMap, m_Topics, b_NewCommitted)
            End If
            o_G.Maps.ActiveMap.Selection.ClearSelectedTopicList(m_Topics)
            m_Topics = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Toggles deadlines across the selection: when ReadDeadline reports 0 the write receives True
    ''' and sets them, any other count gives False and clears them. So a mixed selection with at
    ''' least one deadline is cleared on the first click.
    ''' </summary>
    Private Sub p_CmdActivityDeadline_Click() Handles m_CmdActivityDeadline.Click
        If f_HasValidLicense(True) _
        AndAlso o_G.Maps.HasActiveMap _
        AndAlso o_G.Maps.ActiveMap.Selection.CanEditActivity Then
            Dim m_Topics As New List(Of Topic)
            Dim b_Disparity As Boolean = False
            Dim b_ReadOK As Boolean = False
            Dim i_Deadlined As Integer = 0
            o_G.Maps.ActiveMap.Selection.GetSelectedTopics(m_Topics)
            o_E.ReadDeadline(m_Topics, b_Disparity, b_ReadOK, i_Deadlined)
            If b_ReadOK Then
                o_E.WriteDeadline(o_G.Maps.ActiveMap, m_Topics, (i_Deadlined = 0))
            End If
            o_G.Maps.ActiveMap.Selection.ClearSelectedTopicList(m_Topics)
            m_Topics = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same toggle as deadlines but for blocking: a zero count from ReadBlocking sets blocking on
    ''' all selected topics, any other count clears it.
    ''' </summary>
    Private Sub p_CmdActivityBlock_Click() Handles m_CmdActivityBlock.Click
        If f_HasValidLicense(True) _
        AndAlso o_G.Maps.HasActiveMap _
        AndAlso o_G.Maps.ActiveMap.Selection.CanEditActivity Then
            Dim m_Topics As New List(Of Topic)
            Dim b_Disparity As Boolean = False
            Dim b_ReadOK As Boolean = False
            Dim i_Blocking As Integer = 0
            o_G.Maps.ActiveMap.Selection.GetSelectedTopics(m_Topics)
            o_E.ReadBlocking(m_Topics, b_Disparity, b_ReadOK, i_Blocking)
            If b_ReadOK Then
                o_E.WriteBlocking(o_G.Maps.ActiveMap, m_Topics, (i_Blocking = 0))
            End If
            o_G.Maps.ActiveMap.Selection.ClearSelectedTopicList(m_Topics)
            m_Topics = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Enabled when the selection accepts a new query; never checked.
    ''' </summary>
    Private Sub p_CmdQueryInsert_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdQueryInsert.UpdateState
        b_Enabled = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanInsertQuery
        End If
        b_Checked = False
    End Sub

    ''' <summary>
    ''' The enabling test is repeated because the click can arrive after the state last refreshed.
    ''' The query browser is shown modally with the primary topic loaded and is disposed once it
    ''' closes.
    ''' </summary>
    Private Sub p_CmdQueryInsert_Click() Handles m_CmdQueryInsert.Click
        If f_HasValidLicense(True) AndAlso _
        o_G.Maps.ActiveMap IsNot Nothing AndAlso _
        o_G.Maps.ActiveMap.Selection.CanInsertQuery Then
            Dim m_SelectedTopic As Topic = o_G.Maps.ActiveMap.Selection.PrimaryTopic
            If m_SelectedTopic IsNot Nothing Then
                ' Open query builder 
                Dim m_Builder As frmQueryBrowser = New frmQueryBrowser
                m_Builder.LoadQueries(m_SelectedTopic)
                m_Builder.ShowDialog()
                m_Builder.Dispose()
            End If
            m_SelectedTopic = Nothing
        End If
    End Sub

    Private Sub p_CmdQueryEdit_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdQueryEdit.UpdateState
        b_Enabled = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanEditQuery
        End If
        b_Checked = False
    End Sub

    ''' <summary>
    ''' Edits the query on the primary topic. A business type is attached first if the topic had
    ''' none, and the query is unpacked into it; if the edit then returns False and the type was
    ''' attached only for this edit, it is detached again, so a cancelled edit on a plain topic
    ''' leaves it without one.
    ''' </summary>
    Private Sub p_CmdQueryEdit_Click() Handles m_CmdQueryEdit.Click
        If f_HasValidLicense(True) AndAlso _
        o_G.Maps.ActiveMap IsNot Nothing AndAlso _
        o_G.Maps.ActiveMap.Selection.CanEditQuery Then
            Dim m_SelectedTopic As Topic = o_G.Maps.ActiveMap.Selection.PrimaryTopic
            If m_SelectedTopic IsNot Nothing Then
                Dim b_WasAttached As Boolean = f_HasBusinessTopic(m_SelectedTopic)
                If Not b_WasAttached Then
                    p_AttachQueryBusinessType(m_SelectedTopic)
                End If
                p_QueryUnpack(m_SelectedTopic)
                If Not f_EditQueryBusinessTopic(m_SelectedTopic) AndAlso Not b_WasAttached Then
                    p_DetachQueryBusinessType(m_SelectedTopic)
                End If
            End If
            m_SelectedTopic = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Shared by the two-part Refresh button and Refresh All, so both are enabled together.
    ''' </summary>
    Private Sub p_CmdQueryRefreshAll_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdQueryRefreshAll.UpdateState, m_CmdQueryRefresh.UpdateState
        b_Enabled = False
        If o_G.Maps.HasActiveMap Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanRefreshAllQueries
        End If
        b_Checked = False

    End Sub

    ''' <summary>
    ''' Both the two-part Refresh and Refresh All run this; the map must have been saved
    ''' (f_IsSavedMap with True) before queries run, and the refresh is verbose.
    ''' </summary>
    Private Sub p_CmdQueryRefreshAll_Click() Handles m_CmdQueryRefreshAll.Click, m_CmdQueryRefresh.Click
        If f_HasValidLicense(True) _
        AndAlso o_G.Maps.ActiveMap IsNot Nothing _
        AndAlso o_G.Maps.ActiveMap.Selection.CanRefreshAllQueries _
        AndAlso f_IsSavedMap(o_G.Maps.ActiveMap.Document, True) Then
            f_CmdQueryRefreshAll(True)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes every query in the active map. Pending edits are published first without asking.
    ''' Then, unless a query run is already busy, the schedule is reset, filled with the whole
    ''' document and executed. Returns True only when at least one query was scheduled and ran
    ''' without errors; a busy runner, an empty schedule or any error gives False. b_Verbose
    ''' controls only the message boxes.
    ''' </summary>
    Friend Function f_CmdQueryRefreshAll(ByVal b_Verbose As Boolean) As Boolean
        Dim b_Success As Boolean = False
        ' Make sure last edits are published
        f_QueryPublishEdits(o_G.Maps.ActiveMap, True)
        ' Scan map for markers
        Dim b_HasMarkers As Boolean = o_G.Maps.ActiveMap.HasMarkers
        ' Callers must ensure an active map exists; this method reads ActiveMap without testing
        ' it.
        With o_G.Maps.ActiveMap.MapQuery
            If Not .Busy Then
                .Reset()
                ' AddToSchedule returns how many queries were scheduled; with zero there is
                ' nothing to execute.
                If .AddToSchedule(clsMapQuery.enumQueryRangeSelector.qrs_Document, o_G.Maps.ActiveMap) > 0 Then
                    .Execute()
                    If .HasErrors Then
                        If b_Verbose Then
                            ' All collected error lines are shown together, one per line.
                            MsgBox(Join(.ErrorLog.ToArray, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.T_AppNameShort)
                        End If
                    Else
                        b_Success = True
                    End If
                ElseIf b_Verbose Then
                    MsgBox("No executable queries found in this map", MsgBoxStyle.Information, My.Resources.T_AppNameShort)
                End If
            End If
        End With
        Return b_Success
    End Function

    Private Sub p_CmdQueryRefreshSelected_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdQueryRefreshSelected.UpdateState
        b_Enabled = False
        If o_G.Maps.HasActiveMap Then
            b_Enabled = o_G.Maps.ActiveMap.Selection.CanRefreshSelectedQuery
        End If
        b_Checked = False
    End Sub

    ''' <summary>
    ''' Same sequence as f_CmdQueryRefreshAll but scheduling only the selected trees, always showing
    ''' messages, and with no result returned.
    ''' </summary>
    Private Sub p_CmdQueryRefreshSelected_Click() Handles m_CmdQueryRefreshSelected.Click
        If f_HasValidLicense(True) _
        AndAlso o_G.Maps.ActiveMap IsNot Nothing _
        AndAlso f_IsSavedMap(o_G.Maps.ActiveMap.Document, True) _
        AndAlso o_G.Maps.ActiveMap.Selection.CanRefreshSelectedQuery Then
            ' Make sure last edits are published
            f_QueryPublishEdits(o_G.Maps.ActiveMap, True)
            ' Scan map for markers
            Dim b_HasMarkers As Boolean = o_G.Maps.ActiveMap.HasMarkers
            With o_G.Maps.ActiveMap.MapQuery
                If Not .Busy Then
                    .Reset()
                    If .AddToSchedule(clsMapQuery.enumQueryRangeSelector.qrs_SelectedTrees, o_G.Maps.ActiveMap) > 0 Then
                        .Execute()
                        If .HasErrors Then
                            MsgBox(Join(.ErrorLog.ToArray, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.T_AppNameShort)
                        End If
                    Else
                        MsgBox("No executable queries found in this map", MsgBoxStyle.Information, My.Resources.T_AppNameShort)
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Enabled only while caching is off globally; when the option is already on, a normal refresh
    ''' already uses the caches.
    ''' </summary>
    Private Sub p_CmdQueryRefreshWithCaches_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdQueryRefreshWithCaches.UpdateState
        b_Enabled = False
        If o_G.Maps.HasActiveMap Then
            ' If option to recover cached query data is enabled then disable this item
            b_Enabled = (Not o_G.Options.RefreshCacheFiles) And _
                (o_G.Maps.ActiveMap.Selection.CanRefreshAllQueries)
        End If
        b_Checked = False
    End Sub

    ''' <summary>
    ''' Switches caching on for the duration of one refresh-all and back off afterwards. Because the
    ''' branch only runs when the option was off, switching it back to False restores the previous
    ''' value.
    ''' </summary>
    Private Sub p_CmdQueryRefreshWithCaches_Click() Handles m_CmdQueryRefreshWithCaches.Click
        If Not o_G.Options.RefreshCacheFiles Then
            ' Use cached results from last Sql query if there have been no data changes
            o_G.Options.RefreshCacheFiles = True
            p_CmdQueryRefreshAll_Click()
            o_G.Options.RefreshCacheFiles = False
        End If
    End Sub

    ''' <summary>
    ''' Checked and enabled follow the same value, so the button appears pressed while the active
    ''' map has edits waiting to be published.
    ''' </summary>
    Private Sub p_CmdQueryPublish_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdQueryPublish.UpdateState
        b_Enabled = False
        b_Checked = False
        If o_G.Maps.ActiveMap IsNot Nothing Then
            b_Enabled = o_G.Maps.ActiveMap.HasUnpublishedEdits
            b_Checked = o_G.Maps.ActiveMap.HasUnpublishedEdits
        End If
    End Sub

    ''' <summary>
    ''' Passing False makes f_QueryPublishEdits ask before publishing; HasMarkers runs only after a
    ''' successful publish.
    ''' </summary>
    Private Sub p_CmdQueryPublish_Click() Handles m_CmdQueryPublish.Click
        If f_HasValidLicense(True) AndAlso o_G.Maps.HasActiveMap Then
            ' NB If there are unpublished edits then they are published
            If f_QueryPublishEdits(o_G.Maps.ActiveMap, False) Then
                o_G.Maps.ActiveMap.HasMarkers()
            End If
        End If
    End Sub

    ' Publish edits back to the source map
    ' Return True if edits published otherwise False
    Friend Function f_QueryPublishEdits(ByVal o_Map As clsMap, ByVal b_Preauthorised As Boolean) As Boolean
        ' When b_Preauthorised is False the user is asked, with the document path shown. Cancel
        ' returns False and keeps the edits pending. Publishing reloads the map's source document
        ' through o_G.SourceDocs: it is loaded if not yet open, otherwise reloaded with
        ' IsReloadRequired set first. Topic events stay suspended meanwhile and are restored
        ' from b_SuspendState.
        Dim b_Success As Boolean = False
        ' Publishing needs a map, a saved document and pending edits; any of these missing returns
        ' False without a prompt.
        If o_Map IsNot Nothing AndAlso
        f_IsSavedMap(o_Map.Document, True) AndAlso
        o_Map.HasUnpublishedEdits Then
            Dim s_DocumentPath As String = o_Map.Document.FullName
            If Not b_Preauthorised Then
                b_Preauthorised = (MsgBox(String.Format("Publish updates from map" & vbCrLf & "{0}?", s_DocumentPath), _
                    MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Ok)
            End If
            If b_Preauthorised Then
                o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Start)
                o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Scanning)
                ' Receives the current suspend state so the restore call below can put it back.
                Dim b_SuspendState As Boolean = False
                p_SuspendTopicEvents(b_SuspendState)
                Dim i_SessionID As Integer = o_G.Options.SessionID
                ' A source document not yet held by SourceDocs is subscribed for loading; one
                ' already loaded is marked as needing a reload and subscribed for reloading
                ' instead.
                If Not o_G.SourceDocs.IsLoaded(s_DocumentPath) Then
                    o_G.SourceDocs.Subscribe(i_SessionID, s_DocumentPath, clsDocLink.enumDocLinkAction.dla_Load, True)
                Else
                    o_G.SourceDocs(s_DocumentPath).IsReloadRequired = True
                    o_G.SourceDocs.Subscribe(i_SessionID, s_DocumentPath, clsDocLink.enumDocLinkAction.dla_Reload, True)
                End If
                ' The subscription made just above is released straight away using the same
                ' session ID.
                o_G.SourceDocs.Unsubscribe(o_G.Options.SessionID)
                ' Pending edits are marked published before topic events are restored, so event
                ' handlers running after the restore see the cleared flag.
                o_Map.HasUnpublishedEdits = False
                p_RestoreTopicEvents(b_SuspendState)
                o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Finished)
                b_Success = True
            End If
        End If
        Return b_Success
    End Function

    Private Sub p_CmdDestination_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDestination.UpdateState
        ' e_State remembers the destination last pushed into the combo, so the combo's selection
        ' is rewritten only when the destination changes, or when the combo shows nothing (a combo
        ' built again after a reconnect, while e_State lives on). With no active map the combo
        ' shows dde_ThisMap.
        Static e_State As enumDashDestination = enumDashDestination.dde_None
        Dim e_Destination As enumDashDestination

        If o_G.Maps.HasActiveMap Then
            b_Enabled = o_G.Maps.ActiveMap.CanEditDashDestination
        Else
            b_Enabled = False
        End If
        b_Checked = False
        If o_G.Maps.HasActiveMap Then
            e_Destination = o_G.Maps.ActiveMap.DashDestination
        Else
            e_Destination = enumDashDestination.dde_ThisMap
        End If
        ' A change of active map or of its destination gives a new e_Destination; the combo item
        ' is then looked up by its display string. For example, moving to a map whose destination
        ' differs from e_State selects that destination's item and updates e_State.
        If e_state <> e_Destination OrElse m_CboDestination.CurrentSelection < 1 Then
            e_State = e_Destination
            m_CboDestination.CurrentSelection = _
                m_CboDestination.FindItem(f_DashDestinationToString(e_State))
        End If
    End Sub

    ''' <summary>
    ''' CurrentSelection counts from one, so subtracting one gives the index into
    ''' e_DashDestinationSelection, matching the order in which p_InitialiseRibbon added the items;
    ''' a selection of 1 picks the first entry.
    ''' </summary>
    Private Sub p_CmdDestination_Click() Handles m_CmdDestination.Click
        Dim i_Selection As Integer
        If f_HasValidLicense(True) Then
            If o_G.Maps.HasActiveMap Then
                i_Selection = m_CboDestination.CurrentSelection - 1
                o_G.Maps.ActiveMap.DashDestination = e_DashDestinationSelection(i_Selection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled whenever a map is active; checked mirrors the map's shared flag.
    ''' </summary>
    Private Sub p_CmdIsSharedMap_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdIsSharedMap.UpdateState
        If o_G.Maps.HasActiveMap Then
            b_Enabled = True
            b_Checked = o_G.Maps.ActiveMap.IsShared
        Else
            b_Enabled = False
            b_Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The licence is tested directly, so an unlicensed click does nothing and shows no About
    ''' dialog, unlike commands that go through f_HasValidLicense.
    ''' </summary>
    Private Sub p_CmdIsSharedMap_Click() Handles m_CmdIsSharedMap.Click
        If o_G.Options.IsLicensed Then
            If o_G.Maps.HasActiveMap Then
                o_G.Maps.ActiveMap.IsShared = Not o_G.Maps.ActiveMap.IsShared
            End If
        End If
    End Sub

    Private Sub p_CmdScanJournals_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdScanJournals.UpdateState
        ' NB This is an gated form of the option setting - it can only be set for the current map
        If o_G.Maps.HasActiveMap Then
            ' Enabled only if not already set globally in the appconfig
            If o_G.Options.ScanJournals Then
                ' With the global option on, the box shows checked and cannot be changed for the
                ' map.
                b_Enabled = False
                b_Checked = True
            Else
                b_Enabled = True
                b_Checked = o_G.Maps.ActiveMap.ScanJournals
            End If
        Else
            b_Enabled = False
            b_Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Flips the per-map flag; like IsShared, an unlicensed click is ignored silently.
    ''' </summary>
    Private Sub p_CmdScanJournals_Click() Handles m_CmdScanJournals.Click
        If o_G.Options.IsLicensed Then
            If o_G.Maps.HasActiveMap Then
                o_G.Maps.ActiveMap.ScanJournals = Not o_G.Maps.ActiveMap.ScanJournals
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled whenever a map is active; never checked.
    ''' </summary>
    Private Sub p_CmdAddMarkers_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdAddMarkers.UpdateState
        b_Enabled = o_G.Maps.HasActiveMap
        b_Checked = False
    End Sub

    Private Sub p_CmdAddMarkers_Click() Handles m_CmdAddMarkers.Click
        ' Add markers to map so that queries can find stuff
        If f_HasValidLicense(True) AndAlso o_G.Maps.HasActiveMap Then
            If MsgBox( _
                String.Format("Add {0} map markers to the current map?", My.Resources.T_AppNameShort) _
                , MsgBoxStyle.Question Or MsgBoxStyle.OkCancel _
                , My.Resources.T_AppNameShort) _
                = MsgBoxResult.Ok Then
                ' Markers are added only after OK; HasMarkers is called with True for that
                ' purpose.
                Dim b_HasMarkers As Boolean = o_G.Maps.ActiveMap.HasMarkers(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resources is always enabled; Contexts, Areas and Options have no UpdateState handler in this
    ''' module.
    ''' </summary>
    Private Sub p_CmdConfigureResources_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdConfigureResources.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    Private Sub p_CmdConfigureResources_Click() Handles m_CmdConfigureResources.Click
        If f_HasValidLicense(True) Then
            ' Each configuration button opens the editor of one asset dictionary chosen by its
            ' type.
            o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources).Edit()
        End If
    End Sub

    Private Sub p_CmdConfigureContexts_Click() Handles m_CmdConfigureContexts.Click
        If f_HasValidLicense(True) Then
            o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts).Edit()
        End If
    End Sub

    Private Sub p_CmdConfigureAreas_Click() Handles m_CmdConfigureAreas.Click
        If f_HasValidLicense(True) Then
            o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas).Edit()
        End If
    End Sub

    ''' <summary>
    ''' The options dialog opens without a licence check; Using disposes the form after the modal
    ''' dialog closes.
    ''' </summary>
    Private Sub p_CmdConfigureOptions_Click() Handles m_CmdConfigureOptions.Click
        Using c_Options As New frmOptions
            c_Options.IsStandalone = True
            c_Options.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Help is always enabled; its click and HelpFile's click share one handler.
    ''' </summary>
    Private Sub p_CmdHelp_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdHelp.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    ''' <summary>
    ''' The vendor help file is preferred, with the help page as fallback; p_OpenDocument makes that
    ''' choice.
    ''' </summary>
    Private Sub p_CmdHelpFile_Click() Handles m_CmdHelpFile.Click, m_CmdHelp.Click
        p_OpenDocument(o_G.Options.VendorHelpFile, o_G.Options.VendorHelpPage)
    End Sub

    Private Sub p_CmdPurchase_Click() Handles m_CmdPurchase.Click
        p_PurchaseCommand()
    End Sub
    ''' <summary>
    ''' Friend so that purchase can be started from outside the ribbon too.
    ''' </summary>
    Friend Sub p_PurchaseCommand()
        p_OpenDocument(o_G.Options.VendorPurchaseFile, o_G.Options.VendorPurchasePage)
    End Sub

    Private Sub p_CmdSupport_Click() Handles m_CmdSupport.Click
        p_SupportCommand()
    End Sub
    Friend Sub p_SupportCommand()
        p_OpenDocument(o_G.Options.VendorSupportFile, o_G.Options.VendorSupportPage)
    End Sub

    Private Sub p_CmdTutorials_Click() Handles m_CmdTutorials.Click
        p_OpenDocument(o_G.Options.VendorTutorialsFile, o_G.Options.VendorTutorialsPage)
    End Sub

    ''' <summary>
    ''' Both the About two-part button and About Info show the same modal splash.
    ''' </summary>
    Private Sub p_CmdAboutInfo_Click() Handles m_CmdAboutInfo.Click, m_CmdAbout.Click
        p_AboutCommand()
    End Sub
    Private Sub p_AboutCommand()
        p_ModalSplash(True, True)
    End Sub

    Private Sub p_CmdReleaseNotes_Click() Handles m_CmdReleaseNotes.Click
        p_OpenDocument(o_G.Options.VendorReleaseNotesFile, o_G.Options.VendorReleaseNotesPage)
    End Sub

    Private Sub p_CmdSystemInfo_Click() Handles m_CmdSystemInfo.Click
        p_SystemInfo()
    End Sub
    ''' <summary>
    ''' Collects the options dump into a builder and renders it through p_DumpToHTML under a fixed
    ''' title; the builder is cleared after rendering.
    ''' </summary>
    Friend Sub p_SystemInfo()
        Dim sb_Dump As New Text.StringBuilder
        o_G.Options.Dump(sb_Dump)
        p_DumpToHTML(sb_Dump, "System Info")
        sb_Dump.Clear()
        sb_Dump = Nothing
    End Sub

    ''' <summary>
    ''' Opens a local file if one can be found, otherwise the URL. The extension tests use a
    ''' case-sensitive comparison, so only lowercase .chm and .mmap match. A help file goes to
    ''' p_OpenCHM, a map file's full path is queued with p_SetDeferredDocument, and anything else is
    ''' passed to p_ShellExecute. For example, "guide.chm" found locally opens in p_OpenCHM; if it
    ''' is not found, the flags are cleared and the trimmed URL goes to the shell. With neither a
    ''' file nor a URL nothing happens.
    ''' </summary>
    Friend Sub p_OpenDocument(ByVal s_File As String, ByVal s_URL As String, Optional ByVal s_Arguments As String = "")
        Dim s_Application As String = ""
        Dim b_CHM As Boolean = _
            (String.Compare(IO.Path.GetExtension(s_File), ".chm", False) = 0)
        Dim b_MMAP As Boolean = _
            String.Compare(IO.Path.GetExtension(s_File), ".mmap", False) = 0
        s_File = s_File.Trim
        If (s_File.Length > 0) AndAlso Not (f_FindFile(s_Application, s_File)) Then
            s_Application = ""
            s_File = ""
            ' The page address that replaces a missing file goes to the shell.
            b_CHM = False : b_MMAP = False
        End If
        ' Only when no file remains is the URL used, and it takes the application slot so the
        ' shell opens it directly.
        If (s_Application & s_File).Length = 0 Then
            s_Application = s_URL.Trim
        End If
        If (s_Application & s_File).Length > 0 Then
            If b_CHM Then
                p_OpenCHM(s_Application, s_File, s_Arguments)
            ElseIf b_MMAP Then
                Try
                    ' The map path is built from the application and file parts and made absolute
                    ' before it is queued for opening.
                    s_Application = System.IO.Path.GetFullPath( _
                            System.IO.Path.Combine(s_Application, s_File) _
                            )
                    p_SetDeferredDocument(s_Application)
                Catch ex As Exception
                    p_HandleError("While opening " & s_Application, "Exception", ex)
                End Try
            Else
                p_ShellExecute(s_Application, s_File, s_Arguments)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the licence state, showing the About splash first when the product is unlicensed and
    ''' b_ShowAbout is True; with False it only reports.
    ''' </summary>
    Friend Function f_HasValidLicense(ByVal b_ShowAbout As Boolean) As Boolean
        Dim b_IsLicensed As Boolean = o_G.Options.IsLicensed
        If (Not b_IsLicensed) And b_ShowAbout Then
            p_AboutCommand()
        End If
        Return b_IsLicensed
    End Function

    ''' <summary>
    ''' The debug parent and most debug items are always enabled and never checked.
    ''' </summary>
    Private Sub p_CmdDebug_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    Private Sub p_CmdDebug1_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug1.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    ''' <summary>
    ''' Dump is called with False here and with True in Debug6, which produces the document-link
    ''' variant of the same collection.
    ''' </summary>
    Private Sub p_CmdDebug1_Click() Handles m_CmdDebug1.Click
        Dim sb_Dump As New Text.StringBuilder
        o_G.SourceDocs.Dump(sb_Dump, False)
        p_DumpToHTML(sb_Dump, "o_G.SourceDocs")
        sb_Dump.Clear()
        sb_Dump = Nothing
    End Sub

    Private Sub p_CmdDebug2_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug2.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    Private Sub p_CmdDebug2_Click() Handles m_CmdDebug2.Click
        Dim sb_Dump As New Text.StringBuilder
        o_G.Maps.Dump(sb_Dump)
        p_DumpToHTML(sb_Dump, "o_G.Maps")
        sb_Dump.Clear()
        sb_Dump = Nothing
    End Sub

    Private Sub p_CmdDebug3_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug3.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    ''' <summary>
    ''' The tree view is dumped only while the task pane exists.
    ''' </summary>
    Private Sub p_CmdDebug3_Click() Handles m_CmdDebug3.Click
        If o_G.HasRMPane Then
            Dim sb_Dump As New Text.StringBuilder
            o_G.RMPane.Dump(sb_Dump)
            p_DumpToHTML(sb_Dump, "treeview")
            sb_Dump.Clear()
            sb_Dump = Nothing
        End If
    End Sub

    Private Sub p_CmdDebug4_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug4.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    Private Sub p_CmdDebug4_Click() Handles m_CmdDebug4.Click
        p_SystemInfo()
    End Sub

    ''' <summary>
    ''' Checked reflects whether the per-user initialisation reports itself ready.
    ''' </summary>
    Private Sub p_CmdDebug5_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug5.UpdateState
        b_Enabled = True
        b_Checked = o_G.PerUserInit.Ready
    End Sub

    ''' <summary>
    ''' After a confirmed reinstall the system information is shown so the result can be checked.
    ''' </summary>
    Private Sub p_CmdDebug5_Click() Handles m_CmdDebug5.Click
        If MsgBox("Repeat per-user installation of content files?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.T_AppNameLong) = MsgBoxResult.Yes Then
            o_G.PerUserInit.Install(True)
            p_SystemInfo()
        End If
    End Sub

    Private Sub p_CmdDebug6_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug6.UpdateState
        b_Enabled = True
        b_Checked = False
    End Sub

    Private Sub p_CmdDebug6_Click() Handles m_CmdDebug6.Click
        Dim sb_Dump As New Text.StringBuilder
        o_G.SourceDocs.Dump(sb_Dump, True)
        p_DumpToHTML(sb_Dump, "o_G.SourceDocs.DocLinks")
        sb_Dump.Clear()
        sb_Dump = Nothing
    End Sub

    ''' <summary>
    ''' Enabled only while the diagnostic log reports messages.
    ''' </summary>
    Private Sub p_CmdDebug7_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug7.UpdateState
        b_Enabled = o_G.Diagnostic.HasMessages
        b_Checked = False
    End Sub

    ''' <summary>
    ''' The log is rendered before Reset is called; reversing the order would dump the state after
    ''' the reset.
    ''' </summary>
    Private Sub p_CmdDebug7_Click() Handles m_CmdDebug7.Click
        Dim sb_Dump As New Text.StringBuilder
        o_G.Diagnostic.Dump(sb_Dump)
        p_DumpToHTML(sb_Dump, "o_G.Diagnostic")
        sb_Dump.Clear()
        sb_Dump = Nothing
        o_G.Diagnostic.Reset(True)
    End Sub

    ''' <summary>
    ''' Debug8 to Debug10 are toggles; each shows checked while its diagnostic flag is on and a
    ''' click flips the flag.
    ''' </summary>
    Private Sub p_CmdDebug8_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug8.UpdateState
        b_Enabled = True
        b_Checked = o_G.Diagnostic.Events
    End Sub

    Private Sub p_CmdDebug8_Click() Handles m_CmdDebug8.Click
        o_G.Diagnostic.Events = Not o_G.Diagnostic.Events
    End Sub

    Private Sub p_CmdDebug9_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug9.UpdateState
        b_Enabled = True
        b_Checked = o_G.Diagnostic.Hyperlinks
    End Sub

    Private Sub p_CmdDebug9_Click() Handles m_CmdDebug9.Click
        o_G.Diagnostic.Hyperlinks = Not o_G.Diagnostic.Hyperlinks
    End Sub

    Private Sub p_CmdDebug10_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdDebug10.UpdateState
        b_Enabled = True
        b_Checked = o_G.Diagnostic.MapReader
    End Sub

    Private Sub p_CmdDebug10_Click() Handles m_CmdDebug10.Click
        o_G.Diagnostic.MapReader = Not o_G.Diagnostic.MapReader
    End Sub

    ''' <summary>
    ''' Context-menu twin of Edit1. Its state is read straight from the active map's selection, and
    ''' its click always shows the editor page (TriState.True) instead of toggling.
    ''' </summary>
    Private Sub p_CmdActivityEdit2_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdActivityEdit2.UpdateState
        b_Enabled = o_G.Maps.ActiveMap.Selection.CanEditActivity
        b_Checked = False
    End Sub

    Private Sub p_CmdActivityEdit2_Click() Handles m_CmdActivityEdit2.Click
        If f_HasValidLicense(True) Then
            p_ActivateTaskPane(clsRMPane.enumTaskPanePage.tpp_ActivityEditor, TriState.True)
        End If
    End Sub

    ''' <summary>
    ''' Context-menu twin of Finish1; the click takes the same path through p_CmdActivityFinish
    ''' without cancelling.
    ''' </summary>
    Private Sub p_CmdActivityFinish2_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdActivityFinish2.UpdateState
        b_Enabled = o_G.Maps.ActiveMap.Selection.CanFinishActivity
        b_Checked = False
    End Sub

    Private Sub p_CmdActivityFinish2_Click() Handles m_CmdActivityFinish2.Click
        If f_HasValidLicense(True) Then
            p_CmdActivityFinish(False)
        End If
    End Sub

    ''' <summary>
    ''' Context-menu twin of QueryEdit; the click delegates to the ribbon handler so the licence,
    ''' map and selection checks are identical.
    ''' </summary>
    Private Sub p_CmdQueryEdit2_UpdateState(ByRef b_Enabled As Boolean, ByRef b_Checked As Boolean) Handles m_CmdQueryEdit2.UpdateState
        b_Enabled = o_G.Maps.ActiveMap.Selection.CanEditQuery
        b_Checked = False
    End Sub

    Private Sub p_CmdQueryEdit2_Click() Handles m_CmdQueryEdit2.Click
        p_CmdQueryEdit_Click()
    End Sub

#End Region

End Module
