' Keeps a task pane in step with the topics selected in the active map, and writes the user's
' edits back to those topics. Notify is the entry point. Document activation rebuilds every
' control's item list, a selection change refills the shared topic list, and a data change runs
' each p_ReadX routine, which merges the values of all selected topics into one shown value, or a
' blank when they differ. Each control's change handler applies its value to every selected topic
' through a matching write routine. One bit per control in e__ControlLockCode is held while code
' sets that control or writes from it, so programmatic changes and nested notifications never loop
' back into writes. A second tab holds a dashboard tree whose nodes open a map and bring a topic
' into view, with its own toolstrip buttons.
Partial Friend Class frmRMPane

    ''' <summary>
    ''' Item height given to the owner-drawn combos at start. The p_InitX routines for VCO type,
    ''' committed, priority, percent, deadline and recurrence later set 20 instead, so only the
    ''' blocking combo and the dashboard tree keep 19.
    ''' </summary>
    Private Const N_cboItemHeight As Integer = 19
    ''' <summary>
    ''' Height shared by the combos, the two date pickers and the period spinner, so the rows of the
    ''' pane line up.
    ''' </summary>
    Private Const N_cboHeight As Integer = 21

    ''' <summary>
    ''' Map the pane is bound to, or Nothing when no document is active. The p_InitX routines take
    ''' Nothing as the signal to disable their controls, and most write handlers refuse to write
    ''' without a map.
    ''' </summary>
    Private o__Map As clsMap = Nothing
    ''' <summary>
    ''' Topics selected in o__Map, refilled in place by p_GetSelection. Every read and write routine
    ''' works from this list rather than asking the map again. The routines that loop over it
    ''' themselves leave their controls disabled when it is empty.
    ''' </summary>
    Private m__SelectedTopics As New List(Of Mindjet.MindManager.Interop.Topic)

    ''' <summary>
    ''' Bit mask of enumControlLocks values. A set bit means that control is being changed by code,
    ''' or is writing to the topics, so its handlers must do nothing.
    ''' </summary>
    Private e__ControlLockCode As enumControlLocks = enumControlLocks.clc_None

    ''' <summary>
    ''' Each image list runs parallel to the items of the combo it serves. The p_InitX routines add
    ''' exactly one image per item, in the same order, because each DrawItem handler fetches the
    ''' image by the item's index.
    ''' </summary>
    Private WithEvents o__ImageListBlocking As New ImageList
    Private WithEvents o__ImageListCommitted As New ImageList
    Private WithEvents o__ImageListVCOType As New ImageList
    Private WithEvents o__ImageListPriority As New ImageList
    Private WithEvents o__ImageListPercent As New ImageList
    Private WithEvents o__ImageListDeadline As New ImageList
    Private WithEvents o__ImageListRTInterval As New ImageList

    ''' <summary>
    ''' Last resources text shown by p_ReadResources or written by p_WriteResources. A write is
    ''' skipped while the box still holds this text. s__Contexts and s__Areas do the same for their
    ''' boxes.
    ''' </summary>
    Private s__Resources As String
    ''' <summary>
    ''' Dictionary revision last loaded into cboResources. p_UpdateCBO reloads the combo only when
    ''' the dictionary's revision differs from this field. On activation Notify resets all three
    ''' revision fields to -99999, so the next update reloads unless a dictionary happens to report
    ''' that number.
    ''' </summary>
    Private i__ResourceDictionaryRevision As Integer = -99999
    Private s__Contexts As String
    Private i__ContextsDictionaryRevision As Integer = -99999
    ''' <summary>
    ''' Trimmed labels of the contexts marker group. LocalContexts builds the list on first use and
    ''' p_WriteContexts extends it. p_InitContexts sets it back to Nothing so a newly activated map
    ''' is read afresh.
    ''' </summary>
    Private o__LocalContexts As List(Of String) = Nothing
    ''' <summary>
    ''' Contexts marker group cached by ContextsGroup. It is cleared on activation and in Destroy.
    ''' </summary>
    Private m__ContextsGroup As Mindjet.MindManager.Interop.MapMarkerGroup = Nothing
    ''' <summary>
    ''' The area fields below mirror the context fields above, one for one.
    ''' </summary>
    Private s__Areas As String
    Private i__AreasDictionaryRevision As Integer = -99999
    Private o__LocalAreas As List(Of String) = Nothing
    Private m__AreasGroup As Mindjet.MindManager.Interop.MapMarkerGroup = Nothing

    ''' <summary>
    ''' Map whose query fills the dashboard tree. The Refresh button is enabled only while this is
    ''' set, and clearing the dashboard sets it back to Nothing.
    ''' </summary>
    Private o__RefreshableMap As clsMap = Nothing


#Region "Initialisation"
    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Releases what the pane holds: the topic list is emptied and dropped, and the cached map and
    ''' marker groups are released. m__SelectedTopics is Nothing afterwards, so Notify and the read
    ''' and write routines must not run after this call.
    ''' </summary>
    Friend Sub Destroy()

        p_ClearSelectedTopicList()

        m__SelectedTopics = Nothing

        o__Map = Nothing
        m__AreasGroup = Nothing
        m__ContextsGroup = Nothing

    End Sub

    ''' <summary>
    ''' Sets every entry to Nothing before Clear, dropping each topic reference the list held. The
    ''' list object itself is kept and refilled by p_GetSelection.
    ''' </summary>
    Private Sub p_ClearSelectedTopicList()

        For I_ListIndex As Integer = 0 To m__SelectedTopics.Count - 1
            m__SelectedTopics(I_ListIndex) = Nothing
        Next
        m__SelectedTopics.Clear()


    End Sub
#End Region

    ''' <summary>
    ''' Called once before the pane is used. It sets up the captions, combos, date pickers and tree,
    ''' then labels the start date. The item lists are filled later, by Notify on document
    ''' activation.
    ''' </summary>
    Friend Sub Initialise()

        p_InitialiseControls()
        p_InitialiseStartDateLabel()

    End Sub

    Private Sub p_InitialiseControls()

        ' Captions come from resources and pass through Ribbon.f_CropShortcut before they are
        ' shown on the buttons.
        btnFinish.Text = Ribbon.f_CropShortcut(My.Resources.T_BtnActivityFinishCaption)
        btnCancel.Text = Ribbon.f_CropShortcut(My.Resources.T_BtnActivityCancelCaption)
        btnAdd.Text = Ribbon.f_CropShortcut(My.Resources.T_BtnActivityAddCaption)
        btnInsert.Text = Ribbon.f_CropShortcut(My.Resources.T_BtnActivityInsertCaption)

        ' Each combo holds clsTaskCBOItem objects. DisplayText is what is shown. ValueText carries
        ' the value that the read routines compare and the write routines parse back. The
        ' owner-draw mode hands painting to the DrawItem handlers below.
        cboBlocking.DisplayMember = "DisplayText"
        cboBlocking.ValueMember = "ValueText"
        cboBlocking.Height = N_cboHeight
        cboBlocking.DrawMode = DrawMode.OwnerDrawVariable
        cboBlocking.ItemHeight = N_cboItemHeight

        cboVCOType.DisplayMember = "DisplayText"
        cboVCOType.ValueMember = "ValueText"
        cboVCOType.Height = N_cboHeight
        cboVCOType.DrawMode = DrawMode.OwnerDrawVariable
        cboVCOType.ItemHeight = N_cboItemHeight

        cboCommitted.DisplayMember = "DisplayText"
        cboCommitted.ValueMember = "ValueText"
        cboCommitted.Height = N_cboHeight
        cboCommitted.DrawMode = DrawMode.OwnerDrawVariable
        cboCommitted.ItemHeight = N_cboItemHeight

        cboPriority.DisplayMember = "DisplayText"
        cboPriority.ValueMember = "ValueText"
        cboPriority.Height = N_cboHeight
        cboPriority.DrawMode = DrawMode.OwnerDrawVariable
        cboPriority.ItemHeight = N_cboItemHeight

        cboPercent.DisplayMember = "DisplayText"
        cboPercent.ValueMember = "ValueText"
        cboPercent.Height = N_cboHeight
        cboPercent.DrawMode = DrawMode.OwnerDrawVariable
        cboPercent.ItemHeight = N_cboItemHeight

        cboDeadline.DisplayMember = "DisplayText"
        cboDeadline.ValueMember = "ValueText"
        cboDeadline.Height = N_cboHeight
        cboDeadline.DrawMode = DrawMode.OwnerDrawVariable
        cboDeadline.ItemHeight = N_cboItemHeight

        dtpStartDate.Height = N_cboHeight

        ' cboDueDateNotice is not owner-drawn, so it has no image list and shows plain text.
        cboDueDateNotice.DisplayMember = "DisplayText"
        cboDueDateNotice.ValueMember = "ValueText"
        cboDueDateNotice.Height = N_cboHeight

        dtpDueDate.Height = N_cboHeight

        cboRTInterval.DisplayMember = "DisplayText"
        cboRTInterval.ValueMember = "ValueText"
        numRTPeriod.Height = N_cboHeight
        cboRTInterval.Height = N_cboHeight
        cboRTInterval.DrawMode = DrawMode.OwnerDrawVariable
        cboRTInterval.ItemHeight = N_cboItemHeight


        ' A DateDisplayFormat of "D" selects the long picker format for both dates. Any other
        ' value gives the short format.
        Select Case ConnectFunctions.o_G.Options.DateDisplayFormat
            Case "D"
                dtpStartDate.Format = DateTimePickerFormat.Long
                dtpDueDate.Format = DateTimePickerFormat.Long
            Case Else
                dtpStartDate.Format = DateTimePickerFormat.Short
                dtpDueDate.Format = DateTimePickerFormat.Short
        End Select

        ' The dashboard tree is prepared here, once. After this, only nodes are added or cleared.
        p_TreeViewInit()

    End Sub

    ''' <summary>
    ''' Picks the start-date caption from the PrivateStartDates option. Notify runs this again on
    ''' edn_OptionsUpdated, so the label follows option changes.
    ''' </summary>
    Private Sub p_InitialiseStartDateLabel()

        If ConnectFunctions.o_G.Options.PrivateStartDates Then
            lblStartDate.Text = "Private start:"
        Else
            lblStartDate.Text = "Start Date:"
        End If

    End Sub


#Region "Notifications"

    ''' <summary>
    ''' Dispatches map events, and the cases chain through recursive calls. Activation reloads the
    ''' lists and raises SelectionModified. SelectionModified refreshes the topic list and raises
    ''' DataModified. DataModified re-reads every control. So one activation ends with every control
    ''' showing the new selection.
    ''' </summary>
    Friend Sub Notify(ByVal o_Map As clsMap, ByVal e_Notification As clsMap.enumMapNotification)
        Select Case e_Notification
            Case clsMap.enumMapNotification.edn_DocumentDeactivated
                ' On deactivation the topic list is emptied and the chain is run with no map. The
                ' read routines that loop over the topics therefore disable their controls. The
                ' item lists are left as they are.
                p_GetSelection(Nothing)
                Me.Notify(Nothing, clsMap.enumMapNotification.edn_SelectionModified)
            Case clsMap.enumMapNotification.edn_DocumentActivated
                ' Forcing the revisions to -99999 makes the p_InitResources, p_InitContexts and
                ' p_InitAreas calls below reload their combos from the dictionaries.
                i__ResourceDictionaryRevision = -99999
                i__ContextsDictionaryRevision = -99999
                i__AreasDictionaryRevision = -99999
                p_GetSelection(o_Map)

                ' The p_InitX calls rebuild each control's items for the new map. They must run
                ' before the selection chain, so that the read routines find the items they look
                ' up by ValueText.
                p_InitBlocking()
                p_InitVCOType()
                p_InitCommitted()
                p_InitPriority()
                p_InitPercent()
                p_InitStartDate()
                p_InitDueDate()
                p_InitRecurring()
                p_InitDeadline()
                p_InitResources()
                p_InitContexts()
                p_InitAreas()

                Me.Notify(o__Map, clsMap.enumMapNotification.edn_SelectionModified)

            Case clsMap.enumMapNotification.edn_SelectionModified
                p_GetSelection(o_Map)
                Me.Notify(o__Map, clsMap.enumMapNotification.edn_DataModified)
            Case clsMap.enumMapNotification.edn_DataModified
                ' The toolstrip is recomputed first, because the selection's ability to finish,
                ' add or insert may have changed along with the data.
                p_InitToolstrip()

                ' Each p_ReadX returns at once if its lock bit is set. A notification arriving
                ' while that control is writing therefore cannot overwrite the control mid-write.
                p_ReadBlocking()
                p_ReadVCOType()
                p_ReadCommitted()
                p_ReadPriority()
                p_ReadPercent()
                p_ReadStartDate()
                p_ReadDueDate()
                p_ReadRecurring()
                p_ReadDeadline()
                p_ReadResources()
                p_ReadContexts()
                p_ReadAreas()

            Case clsMap.enumMapNotification.edn_AssetsUpdated

                ' Dictionary changes touch only the three asset combos, and each combo reloads
                ' only if its dictionary revision has moved.
                p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources, cboResources, i__ResourceDictionaryRevision)
                p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts, cboContexts, i__ContextsDictionaryRevision)
                p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas, cboAreas, i__AreasDictionaryRevision)

            Case clsMap.enumMapNotification.edn_OptionsUpdated

                p_InitialiseStartDateLabel()

        End Select

    End Sub

    ''' <summary>
    ''' Rebinds the pane to o_Map and refills the shared list in place. With Nothing the list stays
    ''' empty.
    ''' </summary>
    Private Sub p_GetSelection(ByVal o_Map As clsMap)

        p_ClearSelectedTopicList()

        o__Map = o_Map
        If o__Map IsNot Nothing Then
            ' GetSelectedTopics receives the existing list, so the same object stays referenced by
            ' every routine.
            o__Map.Selection.GetSelectedTopics(m__SelectedTopics)
        End If

    End Sub

#End Region


#Region "Toolstrip"

    ''' <summary>
    ''' Setting the map also refreshes the toolstrip, so the Refresh and Clear buttons follow the
    ''' change at once.
    ''' </summary>
    Friend Property RefreshableMap() As clsMap
        Get
            Return o__RefreshableMap
        End Get
        Set(ByVal value As clsMap)
            o__RefreshableMap = value
            p_InitToolstrip()
        End Set
    End Property

    ''' <summary>
    ''' Returns True when none of the bits in e_LockCode are set. Example: with the mask at 40
    ''' (start date 32 plus priority 8), testing clc_cboPriority gives 40 And 8 = 8, so the control
    ''' is locked, while testing clc_cboBlocking gives 0.
    ''' </summary>
    Private Function f_IsNotLocked(ByVal e_LockCode As enumControlLocks) As Boolean
        Return (e__ControlLockCode And e_LockCode) = 0
    End Function

    ''' <summary>
    ''' Sets the bits with Or. Taking a lock that is already held changes nothing, and the first
    ''' p_ReleaseLock frees it, because the locks do not count nesting.
    ''' </summary>
    Private Sub p_SetLock(ByVal e_LockCode As enumControlLocks)
        e__ControlLockCode = e__ControlLockCode Or e_LockCode
    End Sub

    ''' <summary>
    ''' Clears only the given bits with And Not, leaving other controls' locks in place.
    ''' </summary>
    Private Sub p_ReleaseLock(ByVal e_LockCode As enumControlLocks)
        e__ControlLockCode = e__ControlLockCode And Not e_LockCode
    End Sub

#End Region

#Region "Blocking"

    ''' <summary>
    ''' Rebuilds the blocking combo for the current map: an empty item with value "0" and an
    ''' excluded item with value "1", each paired with its icon. Without a map the list stays empty
    ''' and the combo and label are disabled. Enabling is left to p_ReadBlocking.
    ''' </summary>
    Private Sub p_InitBlocking()

        ' The lock is held while the items change, so p_WriteBlocking ignores any selection event
        ' raised meanwhile.
        p_SetLock(enumControlLocks.clc_cboBlocking)

        cboBlocking.Items.Clear()
        o__ImageListBlocking.Images.Clear()

        If o__Map Is Nothing Then
            cboBlocking.Enabled = False
            lblBlocking.Enabled = False
        Else

            ' Items and images are added in pairs. The DrawItem handler relies on item n having
            ' image n.
            cboBlocking.Items.Add(New clsTaskCBOItem(String.Empty, 0.ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListBlocking, True, My.Resources.T_TreeviewIconNoValue)

            cboBlocking.Items.Add(New clsTaskCBOItem(My.Resources.T_IconExcludedCaption, 1.ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListBlocking, True, My.Resources.T_TreeviewIconExcluded)

        End If

        p_ReleaseLock(enumControlLocks.clc_cboBlocking)

    End Sub

    ''' <summary>
    ''' Paints one item: its icon from the parallel image list at x 3, and its text at x 22, both
    ''' one pixel below the item's top. An index of -1 means there is no item, and nothing is drawn.
    ''' </summary>
    Private Sub p_cboBlocking_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboBlocking.DrawItem

        If e.Index >= 0 Then
            e.Graphics.DrawImage(o__ImageListBlocking.Images(e.Index), New Point(3, e.Bounds.Top + 1))
            e.Graphics.DrawString(CType(cboBlocking.Items(e.Index), clsTaskCBOItem).DisplayText, cboBlocking.Font, Brushes.Black, 22, e.Bounds.Top + 1)
        End If

    End Sub

    ''' <summary>
    ''' Shows the merged blocking value of the selection. b_TaskFound, b_Enabled and i_Blocking, as
    ''' left after the ReadBlocking call, decide the selection and the enabled state.
    ''' </summary>
    Private Sub p_ReadBlocking()

        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim i_Blocking As Integer = 0
        Dim i_CBOIndex As Integer = -1

        If f_IsNotLocked(enumControlLocks.clc_cboBlocking) Then
            ConnectFunctions.o_E.ReadBlocking(m__SelectedTopics, b_TaskFound, b_Enabled, i_Blocking)

            With cboBlocking
                ' Only a found, non-zero value is looked up among the items' ValueText. Example: 1
                ' becomes "1" and matches the second item, index 1. A value of 0, or a number with
                ' no item, leaves -1, so the combo shows nothing rather than the empty first item.
                If b_TaskFound And Not i_Blocking = 0 Then
                    Dim s_Blocking As String = i_Blocking.ToString
                    For I_ItemIndex As Integer = 0 To .Items.Count - 1
                        If (CType(.Items(I_ItemIndex), clsTaskCBOItem)).ValueText = s_Blocking Then
                            i_CBOIndex = I_ItemIndex
                            Exit For
                        End If
                    Next
                End If
                ' The lock wraps the assignment so that SelectedIndexChanged, raised by setting
                ' SelectedIndex, does not write the shown value back to the topics.
                p_SetLock(enumControlLocks.clc_cboBlocking)
                .SelectedIndex = i_CBOIndex
                .Enabled = b_Enabled
                lblBlocking.Enabled = b_Enabled
                p_ReleaseLock(enumControlLocks.clc_cboBlocking)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Handles a pick by the user. The item whose ValueText is "1" turns blocking on, and any other
    ''' item turns it off.
    ''' </summary>
    Private Sub p_WriteBlocking(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBlocking.SelectedIndexChanged

        If f_IsNotLocked(enumControlLocks.clc_cboBlocking) Then
            If o__Map IsNot Nothing Then
                Dim b_Blocking As Boolean = CType(cboBlocking.SelectedItem, clsTaskCBOItem).ValueText = 1.ToString

                ' The lock is held during WriteBlocking, so any p_ReadBlocking reached while the
                ' write runs leaves the combo alone.
                p_SetLock(enumControlLocks.clc_cboBlocking)
                ConnectFunctions.o_E.WriteBlocking(o__Map, m__SelectedTopics, b_Blocking)
                p_ReleaseLock(enumControlLocks.clc_cboBlocking)
            End If
        End If

    End Sub

#End Region


#Region "VCO Type"

    ''' <summary>
    ''' Follows the p_InitBlocking pattern with five items. Each item's ValueText is the integer of
    ''' its clsVCO.enumVCOType member, which p_WriteVCOType parses back.
    ''' </summary>
    Private Sub p_InitVCOType()

        p_SetLock(enumControlLocks.clc_cboVCOType)

        cboVCOType.Items.Clear()
        o__ImageListVCOType.Images.Clear()

        cboVCOType.DrawMode = DrawMode.OwnerDrawVariable
        cboVCOType.ItemHeight = 20

        If o__Map Is Nothing Then
            cboVCOType.Enabled = False
            lblVCOType.Enabled = False
        Else

            ' blank icon & value
            cboVCOType.Items.Add(New clsTaskCBOItem(String.Empty, CInt(clsVCO.enumVCOType.vct_None).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListVCOType, True, My.Resources.T_TreeviewIconNoValue)

            cboVCOType.Items.Add(New clsTaskCBOItem(My.Resources.T_colProjTypeJournal, CInt(clsVCO.enumVCOType.vct_Journal).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListVCOType, True, My.Resources.T_TreeviewIconJournal)

            cboVCOType.Items.Add(New clsTaskCBOItem(My.Resources.T_colProjTypeAction, CInt(clsVCO.enumVCOType.vct_Action).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListVCOType, True, My.Resources.T_TreeviewIconAction)

            cboVCOType.Items.Add(New clsTaskCBOItem(My.Resources.T_colProjTypeProject, CInt(clsVCO.enumVCOType.vct_Project).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListVCOType, True, My.Resources.T_TreeviewIconProject)

            cboVCOType.Items.Add(New clsTaskCBOItem(My.Resources.T_colProjTypeSubproject, CInt(clsVCO.enumVCOType.vct_Subproject).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListVCOType, True, My.Resources.T_TreeviewIconSubproject)

        End If

        p_ReleaseLock(enumControlLocks.clc_cboVCOType)

    End Sub

    Private Sub p_cboVCOType_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboVCOType.DrawItem

        If e.Index >= 0 Then
            e.Graphics.DrawImage(o__ImageListVCOType.Images(e.Index), New Point(3, e.Bounds.Top + 1))
            e.Graphics.DrawString(CType(cboVCOType.Items(e.Index), clsTaskCBOItem).DisplayText, cboVCOType.Font, Brushes.Black, 22, e.Bounds.Top + 1)
        End If
    End Sub

    ''' <summary>
    ''' Selects the item whose ValueText equals the integer text of the type left by ReadVCOType.
    ''' vct_None, like a missing task, maps to -1 rather than to the blank first item.
    ''' </summary>
    Private Sub p_ReadVCOType()
        Dim i_CBOIndex As Integer = -1
        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim e_VCOType As clsVCO.enumVCOType = clsVCO.enumVCOType.vct_Journal

        If f_IsNotLocked(enumControlLocks.clc_cboVCOType) Then
            ConnectFunctions.o_E.ReadVCOType(m__SelectedTopics, b_TaskFound, b_Enabled, e_VCOType)

            With cboVCOType
                If b_TaskFound And Not e_VCOType = clsVCO.enumVCOType.vct_None Then
                    Dim s_VCOType As String = CType(e_VCOType, Integer).ToString
                    For I_ItemIndex As Integer = 0 To .Items.Count - 1
                        If (CType(.Items(I_ItemIndex), clsTaskCBOItem)).ValueText = s_VCOType Then
                            i_CBOIndex = I_ItemIndex
                            Exit For
                        End If
                    Next
                End If
                p_SetLock(enumControlLocks.clc_cboVCOType)
                .SelectedIndex = i_CBOIndex
                .Enabled = b_Enabled
                lblVCOType.Enabled = b_Enabled
                p_ReleaseLock(enumControlLocks.clc_cboVCOType)
            End With
        End If
    End Sub

    ''' <summary>
    ''' CType from String to the enum converts the integer text back to its member. Every item, the
    ''' blank one included, carries a non-empty ValueText, so only a SelectedIndex of -1 leaves
    ''' vct_None.
    ''' </summary>
    Private Sub p_WriteVCOType(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboVCOType.SelectedIndexChanged
        If f_IsNotLocked(enumControlLocks.clc_cboVCOType) Then
            Dim e_VCOType As clsVCO.enumVCOType = clsVCO.enumVCOType.vct_None
            Dim s_Name As String = String.Empty

            If cboVCOType.SelectedIndex > -1 Then
                s_Name = CType(cboVCOType.SelectedItem, clsTaskCBOItem).ValueText
            End If
            If s_Name.Length > 0 Then
                e_VCOType = CType(s_Name, clsVCO.enumVCOType)
            End If

            p_SetLock(enumControlLocks.clc_cboVCOType)
            ConnectFunctions.o_E.WriteVCOType(o__Map, m__SelectedTopics, e_VCOType)
            p_ReleaseLock(enumControlLocks.clc_cboVCOType)
        End If
    End Sub

#End Region


#Region "Committed"

    ''' <summary>
    ''' Three items carry the integer text of Microsoft.VisualBasic.TriState, in this order:
    ''' UseDefault (-2), True (-1) and False (0), each with its icon.
    ''' </summary>
    Private Sub p_InitCommitted()

        p_SetLock(enumControlLocks.clc_cboCommitted)

        cboCommitted.Items.Clear()
        o__ImageListCommitted.Images.Clear()

        cboCommitted.DrawMode = DrawMode.OwnerDrawVariable
        cboCommitted.ItemHeight = 20

        If o__Map Is Nothing Then
            cboCommitted.Enabled = False
            lblCommitted.Enabled = False
        Else

            cboCommitted.Items.Add(New clsTaskCBOItem(My.Resources.T_colCommittedDefault, CInt(TriState.UseDefault).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListCommitted, True, My.Resources.T_TreeviewIconNoValue)

            cboCommitted.Items.Add(New clsTaskCBOItem(My.Resources.T_colCommitted1, CInt(TriState.True).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListCommitted, True, My.Resources.T_TreeviewIconCommitted1)

            cboCommitted.Items.Add(New clsTaskCBOItem(My.Resources.T_colCommitted0, CInt(TriState.False).ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListCommitted, True, My.Resources.T_TreeviewIconCommitted0)

        End If

        p_ReleaseLock(enumControlLocks.clc_cboCommitted)

    End Sub

    Private Sub p_cboCommitted_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboCommitted.DrawItem

        If e.Index >= 0 Then
            e.Graphics.DrawImage(o__ImageListCommitted.Images(e.Index), New Point(3, e.Bounds.Top + 1))
            e.Graphics.DrawString(CType(cboCommitted.Items(e.Index), clsTaskCBOItem).DisplayText, cboCommitted.Font, Brushes.Black, 22, e.Bounds.Top + 1)
        End If

    End Sub

    ''' <summary>
    ''' Example: a found TriState.True gives "-1" and selects index 1, and a found False gives "0"
    ''' and index 2. UseDefault, or no task, leaves -1, so the combo shows nothing rather than the
    ''' default item.
    ''' </summary>
    Private Sub p_ReadCommitted()

        Dim i_CBOIndex As Integer = -1
        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim e_Committed As TriState = TriState.UseDefault

        If f_IsNotLocked(enumControlLocks.clc_cboCommitted) Then
            ConnectFunctions.o_E.ReadCommitted(m__SelectedTopics, b_TaskFound, b_Enabled, e_Committed)

            With cboCommitted
                If b_TaskFound And Not e_Committed = TriState.UseDefault Then
                    Dim s_Committed As String = CType(e_Committed, Integer).ToString
                    For I_ItemIndex As Integer = 0 To .Items.Count - 1
                        If (CType(.Items(I_ItemIndex), clsTaskCBOItem)).ValueText = s_Committed Then
                            i_CBOIndex = I_ItemIndex
                            Exit For
                        End If
                    Next
                End If
                p_SetLock(enumControlLocks.clc_cboCommitted)
                .SelectedIndex = i_CBOIndex
                .Enabled = b_Enabled
                lblCommitted.Enabled = b_Enabled
                p_ReleaseLock(enumControlLocks.clc_cboCommitted)
            End With
        End If

    End Sub

    ''' <summary>
    ''' A blank combo writes UseDefault, the same value as picking the first item. Otherwise the
    ''' item's "-2", "-1" or "0" is converted back to TriState.
    ''' </summary>
    Private Sub p_WriteCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCommitted.SelectedIndexChanged
        If f_IsNotLocked(enumControlLocks.clc_cboCommitted) Then
            Dim e_Committed As TriState = TriState.UseDefault
            Dim s_Name As String = String.Empty

            If cboCommitted.SelectedIndex > -1 Then
                s_Name = CType(cboCommitted.SelectedItem, clsTaskCBOItem).ValueText
            End If
            If s_Name.Length > 0 Then
                e_Committed = CType(s_Name, TriState)
            End If

            p_SetLock(enumControlLocks.clc_cboCommitted)
            ConnectFunctions.o_E.WriteCommitted(o__Map, m__SelectedTopics, e_Committed)
            p_ReleaseLock(enumControlLocks.clc_cboCommitted)
        End If

    End Sub

#End Region


#Region "Priority"

    ''' <summary>
    ''' Lists a "(None)" item with an empty value, then one item per marker of the map's mandatory
    ''' priority group. Each marker gives its label as text and its icon name as value, and the icon
    ''' name is also passed to f_AddBitmapToImageList. The priority names that p_ReadPriority looks
    ''' up must therefore equal these icon names.
    ''' </summary>
    Private Sub p_InitPriority()

        Dim o_MarkerGroup As Mindjet.MindManager.Interop.MapMarkerGroup
        Dim o_Marker As Mindjet.MindManager.Interop.MapMarker

        p_SetLock(enumControlLocks.clc_cboPriority)

        cboPriority.Items.Clear()
        o__ImageListPriority.Images.Clear()

        cboPriority.DrawMode = DrawMode.OwnerDrawVariable
        cboPriority.ItemHeight = 20

        If o__Map Is Nothing Then
            cboPriority.Enabled = False
            lblPriority.Enabled = False
        Else

            ' An exception while reading the marker group ends the filling early. The items added
            ' before it remain in the combo.
            Try
                cboPriority.Items.Add(New clsTaskCBOItem("(None)", String.Empty))
                Utilities.f_AddBitmapToImageList(o__ImageListPriority, True, My.Resources.T_TreeviewIconNoValue)

                o_MarkerGroup = o__Map.Document.MapMarkerGroups.GetMandatoryMarkerGroup(Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypePriority)
                If o_MarkerGroup IsNot Nothing Then
                    For Each o_Marker In o_MarkerGroup
                        cboPriority.Items.Add(New clsTaskCBOItem(o_Marker.Label, o_Marker.Icon.Name))
                        Utilities.f_AddBitmapToImageList(o__ImageListPriority, True, o_Marker.Icon.Name)
                    Next
                End If
            Catch ex As Exception

            End Try

        End If

        o_Marker = Nothing
        o_MarkerGroup = Nothing

        p_ReleaseLock(enumControlLocks.clc_cboPriority)

    End Sub

    Private Sub p_cboPriority_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboPriority.DrawItem

        If e.Index >= 0 Then
            e.Graphics.DrawImage(o__ImageListPriority.Images(e.Index), New Point(3, e.Bounds.Top + 1))
            e.Graphics.DrawString(CType(cboPriority.Items(e.Index), clsTaskCBOItem).DisplayText, cboPriority.Font, Brushes.Black, 22, e.Bounds.Top + 1)
        End If

    End Sub


    ''' <summary>
    ''' Merges priority over the selected topics whose priority is editable. Read-only topics
    ''' neither enable the combo nor count toward the merge.
    ''' </summary>
    Private Sub p_ReadPriority()

        Dim i_CBOIndex As Integer = -1
        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim e_CommonPriority As Mindjet.MindManager.Interop.MmTaskPriority = Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone
        Dim e_Priority As Mindjet.MindManager.Interop.MmTaskPriority

        If f_IsNotLocked(enumControlLocks.clc_cboPriority) Then

            If m__SelectedTopics.Count > 0 Then
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    With m_Topic.Task
                        If Not .PriorityReadOnly Then
                            b_Enabled = True
                            e_Priority = .Priority
                            ' The first editable topic sets the common value. Any later topic that
                            ' differs resets it to mmTaskPriorityNone, which then sticks, because
                            ' every real priority differs from it. Example: 1, 1 shows priority 1,
                            ' while 1, 2, 1 shows nothing.
                            If Not b_TaskFound Then
                                e_CommonPriority = e_Priority
                                b_TaskFound = True
                            Else
                                If Not e_Priority = e_CommonPriority Then
                                    e_CommonPriority = Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone
                                End If
                            End If
                        End If
                    End With
                Next
            End If

            With cboPriority
                If b_TaskFound And Not e_CommonPriority = Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone Then
                    ' The enum is turned into an index and then a name by Utilities, so it can be
                    ' compared with the icon names stored as ValueText.
                    Dim s_Priority As String = Utilities.f_PriorityIndexToName(Utilities.f_PriorityEnumToIndex(e_CommonPriority))
                    For I_ItemIndex As Integer = 0 To .Items.Count - 1
                        If (CType(.Items(I_ItemIndex), clsTaskCBOItem)).ValueText = s_Priority Then
                            i_CBOIndex = I_ItemIndex
                            Exit For
                        End If
                    Next
                End If
                p_SetLock(enumControlLocks.clc_cboPriority)
                .SelectedIndex = i_CBOIndex
                .Enabled = b_Enabled
                lblPriority.Enabled = b_Enabled
                p_ReleaseLock(enumControlLocks.clc_cboPriority)
            End With

        End If

    End Sub

    ''' <summary>
    ''' Writes the picked priority to every selected topic whose priority is editable. "(None)" has
    ''' an empty ValueText, so it writes mmTaskPriorityNone, as a blank combo does. Every other item
    ''' goes through f_PriorityNameToPriority.
    ''' </summary>
    Private Sub p_WritePriority(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPriority.SelectedIndexChanged
        Dim e_Priority As Mindjet.MindManager.Interop.MmTaskPriority
        Dim s_Name As String

        If f_IsNotLocked(enumControlLocks.clc_cboPriority) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then

                    e_Priority = Mindjet.MindManager.Interop.MmTaskPriority.mmTaskPriorityNone
                    s_Name = String.Empty
                    If cboPriority.SelectedIndex > -1 Then
                        s_Name = CType(cboPriority.SelectedItem, clsTaskCBOItem).ValueText
                    End If
                    If s_Name.Length > 0 Then
                        e_Priority = Utilities.f_PriorityNameToPriority(s_Name)
                    End If

                    ' Priority is written straight to each topic's Task under the lock, so any
                    ' p_ReadPriority reached while the loop runs leaves the combo alone.
                    p_SetLock(enumControlLocks.clc_cboPriority)
                    For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                        With m_Topic.Task
                            If Not .PriorityReadOnly Then
                                .Priority = e_Priority
                            End If
                        End With
                    Next
                    p_ReleaseLock(enumControlLocks.clc_cboPriority)
                End If
            End If
        End If

    End Sub

#End Region

#Region "Percent Complete"

    ''' <summary>
    ''' Built the same way as p_InitPriority, from the markers of the percentage-complete group.
    ''' ValueText is the marker's icon name, which p_ReadPercent matches.
    ''' </summary>
    Private Sub p_InitPercent()

        Dim o_MarkerGroup As Mindjet.MindManager.Interop.MapMarkerGroup
        Dim o_Marker As Mindjet.MindManager.Interop.MapMarker

        p_SetLock(enumControlLocks.clc_cboPercent)

        cboPercent.Items.Clear()
        o__ImageListPercent.Images.Clear()

        cboPercent.DrawMode = DrawMode.OwnerDrawVariable
        cboPercent.ItemHeight = 20

        If o__Map Is Nothing Then
            cboPercent.Enabled = False
            lblPercent.Enabled = False
        Else

            Try
                cboPercent.Items.Add(New clsTaskCBOItem("(None)", String.Empty))
                Utilities.f_AddBitmapToImageList(o__ImageListPercent, True, My.Resources.T_TreeviewIconNoValue)

                o_MarkerGroup = o__Map.Document.MapMarkerGroups.GetMandatoryMarkerGroup(Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypePercentageComplete)
                If o_MarkerGroup IsNot Nothing Then
                    For Each o_Marker In o_MarkerGroup
                        cboPercent.Items.Add(New clsTaskCBOItem(o_Marker.Label, o_Marker.Icon.Name))
                        Utilities.f_AddBitmapToImageList(o__ImageListPercent, True, o_Marker.Icon.Name)
                    Next
                End If
            Catch ex As Exception

            End Try

        End If

        o_Marker = Nothing
        o_MarkerGroup = Nothing

        p_ReleaseLock(enumControlLocks.clc_cboPercent)

    End Sub

    Private Sub p_cboPercent_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboPercent.DrawItem

        If e.Index >= 0 Then
            e.Graphics.DrawImage(o__ImageListPercent.Images(e.Index), New Point(3, e.Bounds.Top + 1))
            e.Graphics.DrawString(CType(cboPercent.Items(e.Index), clsTaskCBOItem).DisplayText, cboPercent.Font, Brushes.Black, 22, e.Bounds.Top + 1)
        End If

    End Sub

    ''' <summary>
    ''' Merges Complete over the topics where it is editable, with -1 meaning mixed or unset.
    ''' Example: 50 and 50 give 50, which is turned into a name through f_PercentValueToIndex and
    ''' f_PercentIndexToName and then matched against the items. 50 and 75 give -1, and the combo
    ''' shows nothing. A topic whose own Complete is -1 also reads as nothing.
    ''' </summary>
    Private Sub p_ReadPercent()

        Dim i_CBOIndex As Integer = -1
        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim i_CommonComplete As Integer = -1
        Dim i_Complete As Integer

        If f_IsNotLocked(enumControlLocks.clc_cboPercent) Then

            If m__SelectedTopics.Count > 0 Then
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    With m_Topic.Task
                        If Not .CompleteReadOnly Then
                            b_Enabled = True
                            i_Complete = .Complete
                            If Not b_TaskFound Then
                                i_CommonComplete = i_Complete
                                b_TaskFound = True
                            Else
                                If Not i_Complete = i_CommonComplete Then
                                    i_CommonComplete = -1
                                End If
                            End If
                        End If
                    End With
                Next
            End If

            With cboPercent
                If b_TaskFound And Not i_CommonComplete = -1 Then
                    Dim s_Progress As String = Utilities.f_PercentIndexToName(Utilities.f_PercentValueToIndex(i_CommonComplete))
                    For I_ItemIndex As Integer = 0 To .Items.Count - 1
                        If (CType(.Items(I_ItemIndex), clsTaskCBOItem)).ValueText = s_Progress Then
                            i_CBOIndex = I_ItemIndex
                            Exit For
                        End If
                    Next
                End If
                p_SetLock(enumControlLocks.clc_cboPercent)
                .SelectedIndex = i_CBOIndex
                .Enabled = b_Enabled
                lblPercent.Enabled = b_Enabled
                p_ReleaseLock(enumControlLocks.clc_cboPercent)
            End With

        End If

    End Sub

    ''' <summary>
    ''' The "(None)" item and a blank combo both write -1 as Complete. p_WriteRecurring treats -1 as
    ''' unset and replaces it with 0 when a recurrence is given.
    ''' </summary>
    Private Sub p_WritePercent(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPercent.SelectedIndexChanged
        Dim i_Percent As Integer
        Dim s_Name As String

        If f_IsNotLocked(enumControlLocks.clc_cboPercent) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then
                    i_Percent = -1
                    s_Name = String.Empty
                    If cboPercent.SelectedIndex > -1 Then
                        s_Name = CType(cboPercent.SelectedItem, clsTaskCBOItem).ValueText
                    End If
                    If s_Name.Length > 0 Then
                        i_Percent = Utilities.f_PercentNameToPercent(s_Name)
                    End If

                    ' Locked like the priority loop, so any p_ReadPercent reached during the
                    ' writes leaves the combo alone.
                    p_SetLock(enumControlLocks.clc_cboPercent)
                    For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                        With m_Topic.Task
                            If Not .CompleteReadOnly Then
                                .Complete = i_Percent
                            End If
                        End With
                    Next
                    p_ReleaseLock(enumControlLocks.clc_cboPercent)
                End If
            End If
        End If

    End Sub

#End Region

#Region "Start Date"

    ''' <summary>
    ''' Fills cboDueDateNotice, the preset list for deriving a start date from the due date. It adds
    ''' one item per entry of Utilities.e_DueDateNotices, with the enum's integer as ValueText. It
    ''' takes the start-date lock, which also guards that combo's change handler.
    ''' </summary>
    Private Sub p_InitStartDate()

        p_SetLock(enumControlLocks.clc_dtpStartDate)

        ' SelectedIndex is cleared under the lock before Clear, so
        ' cboDueDateNotice_SelectedIndexChanged ignores the selection event this raises.
        cboDueDateNotice.SelectedIndex = -1
        cboDueDateNotice.Items.Clear()

        If o__Map Is Nothing Then
            lblDueDateNotice.Enabled = False
            cboDueDateNotice.Enabled = False
        Else
            For Each e_Item As Utilities.enumDueDateNotice In Utilities.e_DueDateNotices
                cboDueDateNotice.Items.Add(New clsTaskCBOItem(Utilities.f_StartDatePresetToString(e_Item), CType(e_Item, Integer).ToString))
            Next
        End If

        p_ReleaseLock(enumControlLocks.clc_dtpStartDate)

    End Sub

    ''' <summary>
    ''' Merges start dates over the topics whose start date is editable, reading each one through
    ''' Utilities.f_ReadTopicStartDate. The literal sentinel date means no date.
    ''' </summary>
    Private Sub p_ReadStartDate()

        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim d_CommonStartDate As Date = #12/30/1899#
        Dim d_StartDate As Date

        If f_IsNotLocked(enumControlLocks.clc_dtpStartDate) Then

            If m__SelectedTopics.Count > 0 Then
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    With m_Topic.Task
                        If Not .StartDateReadOnly Then
                            b_Enabled = True
                            d_StartDate = Utilities.f_ReadTopicStartDate(m_Topic)
                            ' Topics without a start date are skipped. The first dated topic sets
                            ' the common date, and a different one resets it to the sentinel.
                            ' Example: none, X, X shows X checked, while X and Y uncheck the
                            ' picker.
                            If Not d_StartDate = #12/30/1899# Then
                                If Not b_TaskFound Then
                                    d_CommonStartDate = d_StartDate
                                    b_TaskFound = True
                                Else
                                    If Not d_StartDate = d_CommonStartDate Then
                                        d_CommonStartDate = #12/30/1899#
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            End If

            p_SetLock(enumControlLocks.clc_dtpStartDate)
            ' When there is no common date, the picker is only unchecked and its Value is left as
            ' it was. The lock keeps the resulting ValueChanged from reaching p_WriteStartDate.
            If d_CommonStartDate = #12/30/1899# Then
                dtpStartDate.Checked = False
            Else
                dtpStartDate.Value = d_CommonStartDate
                dtpStartDate.Checked = True
            End If
            dtpStartDate.Enabled = b_Enabled
            lblStartDate.Enabled = b_Enabled
            p_ReleaseLock(enumControlLocks.clc_dtpStartDate)
        End If

    End Sub

    ''' <summary>
    ''' Writes the picked start date to every topic whose start date is editable, or the sentinel
    ''' date when the picker is unchecked. It refuses while either date lock is held, so a
    ''' start-date change caused by reading or writing the due date is not written back.
    ''' </summary>
    Private Sub p_WriteStartDate(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpStartDate.ValueChanged
        Dim b_InvalidFound As Boolean = False
        Dim d_DueDate As Date = #12/30/1899#
        Dim d_StartDate As Date

        If f_IsNotLocked(enumControlLocks.clc_dtpStartDate) And f_IsNotLocked(enumControlLocks.clc_dtpDueDate) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then
                    d_StartDate = #12/30/1899#
                    If dtpStartDate.Checked Then
                        d_StartDate = dtpStartDate.Value
                    End If

                    ' Both locks are held during the loop. The start lock blocks re-entry from
                    ' this picker, and the due lock keeps p_ReadDueDate and p_WriteDueDate out
                    ' while due dates are being restored.
                    p_SetLock(enumControlLocks.clc_dtpStartDate)
                    p_SetLock(enumControlLocks.clc_dtpDueDate)
                    Try
                        For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                            With m_Topic.Task
                                If Not .StartDateReadOnly Then
                                    ' The due date is captured before the start date is written.
                                    ' Unless start dates are private, it is written back
                                    ' afterwards, so each topic ends with the due date it had.
                                    ' Topics without an editable due date keep the sentinel and
                                    ' get nothing written back.
                                    d_DueDate = #12/30/1899#
                                    If Not .DueDateReadOnly And .HasDueDate Then
                                        d_DueDate = .DueDate
                                    End If
                                    Utilities.f_WriteTopicStartDate(m_Topic, d_StartDate)
                                    If Not ConnectFunctions.o_G.Options.PrivateStartDates Then
                                        If Not d_DueDate = #12/30/1899# Then
                                            .DueDate = d_DueDate
                                        End If
                                    End If
                                    If Not b_InvalidFound And Not f_ValidateDates(m_Topic, True) Then
                                        b_InvalidFound = True
                                    End If
                                End If
                            End With
                        Next
                    Catch ex As Exception

                    End Try
                    ' The due lock is released before p_ReadDueDate, which would otherwise return
                    ' at once. The start lock stays held, so the re-read cannot trigger this
                    ' handler again. With private start dates this routine wrote no due dates, so
                    ' no re-read is done.
                    p_ReleaseLock(enumControlLocks.clc_dtpDueDate)
                    If Not ConnectFunctions.o_G.Options.PrivateStartDates Then
                        p_ReadDueDate()
                    End If
                    p_ReleaseLock(enumControlLocks.clc_dtpStartDate)

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Acts as a one-shot command. A pick is turned into a start date counted back from the checked
    ''' due date, and the combo is then reset to blank. Nothing happens when the due date is
    ''' unchecked or ddn_None is picked.
    ''' </summary>
    Private Sub cboDueDateNotice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDueDateNotice.SelectedIndexChanged

        Dim e_Notice As Utilities.enumDueDateNotice = Utilities.enumDueDateNotice.ddn_None
        Dim d_DueDate, d_StartDate As Date

        If f_IsNotLocked(enumControlLocks.clc_dtpStartDate) Then

            If cboDueDateNotice.SelectedIndex > -1 Then
                ' ValueText holds the enum's integer text, and CType converts it back to the
                ' member.
                e_Notice = CType(CType(cboDueDateNotice.SelectedItem, clsTaskCBOItem).ValueText, Utilities.enumDueDateNotice)
            End If

            If dtpDueDate.Checked AndAlso Not e_Notice = Utilities.enumDueDateNotice.ddn_None Then

                d_DueDate = dtpDueDate.Value

                ' The reset runs under the start-date lock, so the event it raises does not
                ' re-enter this handler.
                p_SetLock(enumControlLocks.clc_dtpStartDate)
                cboDueDateNotice.SelectedIndex = -1
                p_ReleaseLock(enumControlLocks.clc_dtpStartDate)


                ' Each offset is subtracted from the due date. AddMonths keeps the day of the
                ' month where it can and clamps it otherwise. Example: for a due date on the 31st,
                ' ddn_1Month gives the last day of the previous month when that month is shorter.
                ' ddn_2Weeks is always 14 days back.
                Select Case e_Notice
                    Case Utilities.enumDueDateNotice.ddn_0Days
                        d_StartDate = d_DueDate
                    Case Utilities.enumDueDateNotice.ddn_1Day
                        d_StartDate = d_DueDate.AddDays(-1)
                    Case Utilities.enumDueDateNotice.ddn_1Month
                        d_StartDate = d_DueDate.AddMonths(-1)
                    Case Utilities.enumDueDateNotice.ddn_1Week
                        d_StartDate = d_DueDate.AddDays(-7)
                    Case Utilities.enumDueDateNotice.ddn_2Days
                        d_StartDate = d_DueDate.AddDays(-2)
                    Case Utilities.enumDueDateNotice.ddn_2Months
                        d_StartDate = d_DueDate.AddMonths(-2)
                    Case Utilities.enumDueDateNotice.ddn_2Weeks
                        d_StartDate = d_DueDate.AddDays(-14)
                    Case Utilities.enumDueDateNotice.ddn_3Months
                        d_StartDate = d_DueDate.AddMonths(-3)
                    Case Utilities.enumDueDateNotice.ddn_4Days
                        d_StartDate = d_DueDate.AddDays(-4)
                End Select


                ' No explicit write happens here. The box is ticked first, so that setting Value
                ' raises dtpStartDate.ValueChanged with a checked picker, and p_WriteStartDate
                ' then stores the date on the topics.
                dtpStartDate.Checked = True
                dtpStartDate.Value = d_StartDate

            End If
        End If

    End Sub

#End Region

#Region "Due Date"

    Private Sub p_InitDueDate()

    End Sub

    ''' <summary>
    ''' Merges due dates like p_ReadStartDate, but reads Task.DueDate directly and skips topics set
    ''' to the sentinel date.
    ''' </summary>
    Private Sub p_ReadDueDate()

        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim d_CommonDueDate As Date = #12/30/1899#
        Dim d_DueDate As Date

        If f_IsNotLocked(enumControlLocks.clc_dtpDueDate) Then

            If m__SelectedTopics.Count > 0 Then
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    With m_Topic.Task
                        If Not .DueDateReadOnly Then
                            b_Enabled = True
                            d_DueDate = .DueDate
                            If Not d_DueDate = #12/30/1899# Then
                                If Not b_TaskFound Then
                                    d_CommonDueDate = d_DueDate
                                    b_TaskFound = True
                                Else
                                    If Not d_DueDate = d_CommonDueDate Then
                                        d_CommonDueDate = #12/30/1899#
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next
            End If

            p_SetLock(enumControlLocks.clc_dtpDueDate)
            ' The notice combo and its label are enabled only when a common due date is shown,
            ' because a start date can only be counted back from one.
            If d_CommonDueDate = #12/30/1899# Then
                dtpDueDate.Checked = False
                lblDueDateNotice.Enabled = False
                cboDueDateNotice.Enabled = False
            Else
                dtpDueDate.Value = d_CommonDueDate
                dtpDueDate.Checked = True
                lblDueDateNotice.Enabled = b_Enabled
                cboDueDateNotice.Enabled = b_Enabled
            End If
            lblDueDate.Enabled = b_Enabled
            dtpDueDate.Enabled = b_Enabled
            p_ReleaseLock(enumControlLocks.clc_dtpDueDate)
        End If

    End Sub

    ''' <summary>
    ''' Writes the picked due date to every topic with an editable due date, or the sentinel date
    ''' when the picker is unchecked. The notice combo is enabled or disabled straight away to match
    ''' the checkbox.
    ''' </summary>
    Private Sub p_WriteDueDate(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDueDate.ValueChanged
        Dim b_InvalidFound As Boolean = False
        Dim d_DueDate As Date

        If f_IsNotLocked(enumControlLocks.clc_dtpDueDate) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then
                    d_DueDate = #12/30/1899#
                    If dtpDueDate.Checked Then
                        d_DueDate = dtpDueDate.Value
                        lblDueDateNotice.Enabled = True
                        cboDueDateNotice.Enabled = True
                    Else
                        lblDueDateNotice.Enabled = False
                        cboDueDateNotice.Enabled = False
                    End If

                    ' Only the due lock is taken. p_ReadStartDate checks the start lock alone, so
                    ' it can refresh the start picker afterwards while this lock still blocks
                    ' re-entry into p_WriteDueDate.
                    p_SetLock(enumControlLocks.clc_dtpDueDate)
                    Try
                        For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                            With m_Topic.Task
                                If Not .DueDateReadOnly Then
                                    .DueDate = d_DueDate
                                    If Not b_InvalidFound And Not f_ValidateDates(m_Topic, True) Then
                                        b_InvalidFound = True
                                    End If
                                End If
                            End With
                        Next
                    Catch ex As Exception
                    End Try
                    ' Unless start dates are private, the start picker is re-read so it shows what
                    ' the topics hold after the due-date write.
                    If Not ConnectFunctions.o_G.Options.PrivateStartDates Then
                        p_ReadStartDate()
                    End If
                    p_ReleaseLock(enumControlLocks.clc_dtpDueDate)
                End If
            End If
        End If

    End Sub

    Private Function f_ValidateDates(ByVal m_Topic As Mindjet.MindManager.Interop.Topic, ByVal b_Msgbox As Boolean) As Boolean
        Dim d_StartDate, d_DueDate As DateTime
        Dim b_IsValid As Boolean

        d_StartDate = Utilities.f_ReadTopicStartDate(m_Topic)
        d_DueDate = m_Topic.Task.DueDate
        b_IsValid = True
        Return b_IsValid
    End Function

#End Region

#Region "Deadline"

    ''' <summary>
    ''' Follows the two-item pattern of p_InitBlocking: a blank item with value "0" and a deadline
    ''' item with value "1", each with its icon.
    ''' </summary>
    Private Sub p_InitDeadline()

        p_SetLock(enumControlLocks.clc_cboDeadline)

        cboDeadline.Items.Clear()
        o__ImageListDeadline.Images.Clear()

        cboDeadline.DrawMode = DrawMode.OwnerDrawVariable
        cboDeadline.ItemHeight = 20

        If o__Map Is Nothing Then
            lblDeadline.Enabled = False
            cboDeadline.Enabled = False
        Else

            cboDeadline.Items.Add(New clsTaskCBOItem(String.Empty, 0.ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListDeadline, True, My.Resources.T_TreeviewIconNoValue)

            cboDeadline.Items.Add(New clsTaskCBOItem(My.Resources.T_colDeadline1, 1.ToString))
            Utilities.f_AddBitmapToImageList(o__ImageListDeadline, True, My.Resources.T_TreeviewIconDeadline)

        End If

        p_ReleaseLock(enumControlLocks.clc_cboDeadline)

    End Sub

    Private Sub p_cboDeadline_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboDeadline.DrawItem

        If e.Index >= 0 Then
            e.Graphics.DrawImage(o__ImageListDeadline.Images(e.Index), New Point(3, e.Bounds.Top + 1))
            e.Graphics.DrawString(CType(cboDeadline.Items(e.Index), clsTaskCBOItem).DisplayText, cboDeadline.Font, Brushes.Black, 22, e.Bounds.Top + 1)
        End If

    End Sub

    ''' <summary>
    ''' Does the same lookup as p_ReadBlocking, using the values left by ReadDeadline. A found 1
    ''' selects index 1, while 0 or no task leaves the combo blank.
    ''' </summary>
    Private Sub p_ReadDeadline()

        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim i_Deadline As Integer = 0
        Dim i_CBOIndex As Integer = -1

        If f_IsNotLocked(enumControlLocks.clc_cboDeadline) Then
            ConnectFunctions.o_E.ReadDeadline(m__SelectedTopics, b_TaskFound, b_Enabled, i_Deadline)

            With cboDeadline
                If b_TaskFound And Not i_Deadline = 0 Then
                    Dim s_Deadline As String = i_Deadline.ToString
                    For I_ItemIndex As Integer = 0 To .Items.Count - 1
                        If (CType(.Items(I_ItemIndex), clsTaskCBOItem)).ValueText = s_Deadline Then
                            i_CBOIndex = I_ItemIndex
                            Exit For
                        End If
                    Next
                End If
                p_SetLock(enumControlLocks.clc_cboDeadline)
                .SelectedIndex = i_CBOIndex
                .Enabled = b_Enabled
                lblDeadline.Enabled = b_Enabled
                p_ReleaseLock(enumControlLocks.clc_cboDeadline)
            End With
        End If

    End Sub

    Private Sub p_WriteDeadline(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDeadline.SelectedIndexChanged

        If f_IsNotLocked(enumControlLocks.clc_cboDeadline) Then
            ' An item whose ValueText is "1" turns the deadline on, and the blank item turns it
            ' off. The lock is held while WriteDeadline runs.
            Dim b_Deadline As Boolean = CType(cboDeadline.SelectedItem, clsTaskCBOItem).ValueText = 1.ToString

            p_SetLock(enumControlLocks.clc_cboDeadline)
            ConnectFunctions.o_E.WriteDeadline(o__Map, m__SelectedTopics, b_Deadline)
            p_ReleaseLock(enumControlLocks.clc_cboDeadline)
        End If

    End Sub

#End Region

#Region "Recurring"

    ''' <summary>
    ''' Resets the period to 0 and rebuilds the interval list from
    ''' Utilities.e_RecurringTaskIntervals in array order. p_WriteRecurring relies on that order
    ''' when it selects an item by Array.IndexOf. rti_None gets the empty icon, and every other
    ''' interval gets the date icon.
    ''' </summary>
    Private Sub p_InitRecurring()

        p_SetLock(enumControlLocks.clc_cboRTInfo)

        ' The reset values are set under the lock, so neither change handler writes them to the
        ' topics.
        numRTPeriod.Value = 0
        cboRTInterval.SelectedIndex = -1
        cboRTInterval.Items.Clear()
        o__ImageListRTInterval.Images.Clear()

        cboRTInterval.DrawMode = DrawMode.OwnerDrawVariable
        cboRTInterval.ItemHeight = 20

        If o__Map Is Nothing Then
            cboRTInterval.Enabled = False
            lblRecurring.Enabled = False
        Else
            For Each e_Item As Utilities.enumRecurringTaskInterval In Utilities.e_RecurringTaskIntervals
                cboRTInterval.Items.Add(New clsTaskCBOItem(Utilities.f_RecurringTaskIntervalToString(e_Item), CType(e_Item, Integer).ToString))
                If e_Item = Utilities.enumRecurringTaskInterval.rti_None Then
                    Utilities.f_AddBitmapToImageList(o__ImageListRTInterval, True, My.Resources.T_TreeviewIconNoValue)
                Else
                    Utilities.f_AddBitmapToImageList(o__ImageListRTInterval, True, My.Resources.T_TreeviewIconDate)
                End If
            Next
        End If

        p_ReleaseLock(enumControlLocks.clc_cboRTInfo)

    End Sub

    Private Sub p_cboRTInterval_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cboRTInterval.DrawItem

        If e.Index >= 0 Then
            e.Graphics.DrawImage(o__ImageListRTInterval.Images(e.Index), New Point(3, e.Bounds.Top + 1))
            e.Graphics.DrawString(CType(cboRTInterval.Items(e.Index), clsTaskCBOItem).DisplayText, cboRTInterval.Font, Brushes.Black, 22, e.Bounds.Top + 1)
        End If

    End Sub

    ''' <summary>
    ''' Finds the period and interval shared by the selected topics. Every selected topic enables
    ''' the controls, even one whose read throws. The first mismatch in either value sets 0 and
    ''' rti_None and ends the loop. Example: period 2 with rti_WeeksFromDue on two topics shows 2
    ''' and selects that interval, while periods 2 and 3 show 0 and a blank interval.
    ''' </summary>
    Private Sub p_ReadRecurring()

        Dim i_CBOIndex As Integer = -1
        Dim I_Period, I_ItemIndex As Integer
        Dim e_Interval As Utilities.enumRecurringTaskInterval

        Dim b_NothingRead As Boolean = True
        Dim b_TaskFound As Boolean = False

        Dim I_CommonPeriod As Integer = 0
        ' The rti_YearsFromDue start value is never shown by itself. It reaches the combo only
        ' after a topic has been read, and that read replaces it.
        Dim E_CommonInterval As Utilities.enumRecurringTaskInterval = Utilities.enumRecurringTaskInterval.rti_YearsFromDue

        If f_IsNotLocked(enumControlLocks.clc_cboRTInfo) Then

            If m__SelectedTopics.Count > 0 Then
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    b_TaskFound = True
                    Try
                        ' A topic whose read throws is skipped by the Catch and takes no part in
                        ' the common pair.
                        Utilities.f_ReadRecurringTaskInfo(m_Topic, I_Period, e_Interval)
                        ' b_NothingRead is True only until the first topic is read successfully.
                        ' After that it is False, and that False is what allows the interval to be
                        ' looked up below.
                        If b_NothingRead Then
                            I_CommonPeriod = I_Period
                            E_CommonInterval = e_Interval
                            b_NothingRead = False
                        Else
                            ' True when either the period or the interval differs from the common
                            ' pair. Not applies to each comparison before Or.
                            If Not I_CommonPeriod = I_Period Or Not E_CommonInterval = e_Interval Then
                                I_CommonPeriod = 0
                                E_CommonInterval = Utilities.enumRecurringTaskInterval.rti_None
                                Exit For
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If

            With cboRTInterval
                ' rti_None, whether read or produced by a mismatch, leaves the interval combo
                ' blank instead of selecting the None item.
                If Not b_NothingRead And Not E_CommonInterval = Utilities.enumRecurringTaskInterval.rti_None Then
                    Dim s_Units As String = CType(E_CommonInterval, Integer).ToString
                    For I_ItemIndex = 0 To .Items.Count - 1
                        If CType(.Items(I_ItemIndex), clsTaskCBOItem).ValueText = s_Units Then
                            i_CBOIndex = I_ItemIndex
                            Exit For
                        End If
                    Next
                End If
                ' The period, interval and enabled states are set under the lock. Assigning them
                ' raises ValueChanged and SelectedIndexChanged, which would otherwise call
                ' p_WriteRecurring.
                p_SetLock(enumControlLocks.clc_cboRTInfo)
                numRTPeriod.Value = I_CommonPeriod
                numRTPeriod.Enabled = b_TaskFound
                lblRecurring.Enabled = b_TaskFound
                .SelectedIndex = i_CBOIndex
                .Enabled = b_TaskFound
                p_ReleaseLock(enumControlLocks.clc_cboRTInfo)
            End With

        End If

    End Sub

    ''' <summary>
    ''' A period change lets the period decide how the interval is adjusted.
    ''' </summary>
    Private Sub numRTPeriod_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numRTPeriod.ValueChanged

        p_WriteRecurring(False)

    End Sub

    ''' <summary>
    ''' An interval change lets the interval decide how the period is adjusted.
    ''' </summary>
    Private Sub cboRTInterval_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboRTInterval.SelectedIndexChanged

        p_WriteRecurring(True)

    End Sub

    ''' <summary>
    ''' Keeps the period and interval consistent, then writes them to every selected topic. With
    ''' b_IntervalPriority True the interval wins: rti_None forces the period to 0, and any other
    ''' interval lifts a period of 0 to 1. With False the period wins: 0 clears the interval, and a
    ''' positive period with no interval picks rti_WeeksFromDue. Example: picking an interval while
    ''' the period shows 0 writes period 1 with that interval.
    ''' </summary>
    Private Sub p_WriteRecurring(ByVal b_IntervalPriority As Boolean)

        Dim I_Period As Integer
        Dim e_Interval As Utilities.enumRecurringTaskInterval

        If f_IsNotLocked(enumControlLocks.clc_cboRTInfo) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then

                    I_Period = CInt(numRTPeriod.Value)
                    ' A negative spinner value is clamped to 0, and shown as 0, before anything
                    ' else is decided.
                    If I_Period < 0 Then
                        I_Period = 0
                        numRTPeriod.Value = 0
                    End If

                    e_Interval = Utilities.enumRecurringTaskInterval.rti_None
                    If cboRTInterval.SelectedIndex > -1 Then
                        e_Interval = CType(CType(cboRTInterval.SelectedItem, clsTaskCBOItem).ValueText, Utilities.enumRecurringTaskInterval)
                    End If

                    ' These control updates happen before the lock is taken. They raise the other
                    ' control's event and can run a nested p_WriteRecurring before this call
                    ' writes.
                    If b_IntervalPriority Then
                        If e_Interval = Utilities.enumRecurringTaskInterval.rti_None Then
                            I_Period = 0
                            numRTPeriod.Value = I_Period
                        Else
                            If I_Period = 0 Then
                                I_Period = 1
                                numRTPeriod.Value = I_Period
                            End If
                        End If
                    Else
                        If I_Period = 0 Then
                            e_Interval = Utilities.enumRecurringTaskInterval.rti_None
                            cboRTInterval.SelectedIndex = -1
                        Else
                            If e_Interval = Utilities.enumRecurringTaskInterval.rti_None Then
                                e_Interval = Utilities.enumRecurringTaskInterval.rti_WeeksFromDue
                                ' The index is looked up in Utilities.e_RecurringTaskIntervals
                                ' because p_InitRecurring added the combo items in that array's
                                ' order.
                                cboRTInterval.SelectedIndex = Array.IndexOf(Of Utilities.enumRecurringTaskInterval)(Utilities.e_RecurringTaskIntervals, Utilities.enumRecurringTaskInterval.rti_WeeksFromDue)
                            End If
                        End If
                    End If


                    p_SetLock(enumControlLocks.clc_cboRTInfo)
                    Try
                        For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                            ' The task is adjusted only for topics where f_WriteRecurringTaskInfo
                            ' returns True. A positive period turns an unset Complete of -1 into
                            ' 0. An editable due date still at the sentinel date is set to today,
                            ' so a recurrence always has a due date to count from.
                            If Utilities.f_WriteRecurringTaskInfo(m_Topic, I_Period, e_Interval) Then
                                If I_Period > 0 AndAlso m_Topic.Task.Complete = -1 Then
                                    m_Topic.Task.Complete = 0
                                End If
                                If Not m_Topic.Task.DueDateReadOnly AndAlso m_Topic.Task.DueDate = #12/30/1899# Then

                                    m_Topic.Task.DueDate = Date.Today
                                End If
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                    p_ReleaseLock(enumControlLocks.clc_cboRTInfo)


                End If
            End If
        End If

    End Sub

#End Region


#Region "Resources"

    ''' <summary>
    ''' Widens a caret or selection in a comma-separated text box to the whole item around it. The
    ''' widened start and length come back through the ByRef arguments, and the result is True when
    ''' the length is above 0. The text is split at the selection into left, middle and right parts.
    ''' The left part is cut back to just after its last comma, the right part up to its first
    ''' comma, and both are added to the selection.
    ''' </summary>
    Private Function f_HasEffectiveSelection(ByVal o_TextBox As TextBox, ByRef i_SelectionStart As Integer, ByRef i_SelectionLength As Integer) As Boolean

        Dim s_TxtString As String = o_TextBox.Text
        Dim s_LeftString, s_MiddleString, s_RightString As String
        Dim I_CommaPosition As Integer

        s_LeftString = String.Empty
        s_MiddleString = String.Empty
        s_RightString = String.Empty

        i_SelectionStart = o_TextBox.SelectionStart
        i_SelectionLength = o_TextBox.SelectionLength

        If s_TxtString.Length > 0 Then

            ' Example: in "red, green, blue", a caret at 7, after "gr", gives a left part of "red,
            ' gr" and a right part of "een, blue". Cutting at the commas leaves " gr" and "een",
            ' so the start becomes 4 and the length 6, that is " green", which the callers trim.
            If i_SelectionStart > 0 Then
                s_LeftString = s_TxtString.Substring(0, i_SelectionStart)
            End If
            If i_SelectionLength > 0 Then
                s_MiddleString = s_TxtString.Substring(i_SelectionStart, i_SelectionLength)
            End If
            If i_SelectionStart + i_SelectionLength < s_TxtString.Length Then
                s_RightString = s_TxtString.Substring(i_SelectionStart + i_SelectionLength, s_TxtString.Length - (i_SelectionStart + i_SelectionLength))
            End If

        End If

        ' Only a comma counts as a separator. When there is none, the backward scan ends at -1 and
        ' the whole left part is kept.
        If s_LeftString.Length > 0 Then
            I_CommaPosition = s_LeftString.Length - 1
            While I_CommaPosition >= 0
                If ",".Contains(s_LeftString.Substring(I_CommaPosition, 1)) Then
                    Exit While
                End If
                I_CommaPosition -= 1
            End While
            s_LeftString = s_LeftString.Substring(I_CommaPosition + 1, s_LeftString.Length - (I_CommaPosition + 1))
        End If

        If s_RightString.Length > 0 Then
            I_CommaPosition = 0
            While I_CommaPosition < s_RightString.Length
                If ",".Contains(s_RightString.Substring(I_CommaPosition, 1)) Then
                    Exit While
                End If
                I_CommaPosition += 1
            End While
            s_RightString = s_RightString.Substring(0, I_CommaPosition)
        End If

        ' A selection that itself begins or ends with a comma already reaches past the item's
        ' edge, so the neighbouring text on that side is not added.
        If s_MiddleString.Length > 0 Then
            If ",".Contains(s_MiddleString.Substring(0, 1)) Then
                s_LeftString = String.Empty
            End If
            If ",".Contains(s_MiddleString.Substring(s_MiddleString.Length - 1, 1)) Then
                s_RightString = String.Empty
            End If
        End If

        ' A bare caret is widened only when its item has text on both sides of it. A caret at the
        ' very start or end of the text, or directly beside a comma, therefore gives False. A
        ' selection of only spaces is not widened and is returned as it stands.
        If s_MiddleString.Trim.Length > 0 Or (s_MiddleString.Length = 0 And s_LeftString.Length > 0 And s_RightString.Length > 0) Then
            i_SelectionStart = i_SelectionStart - s_LeftString.Length
            i_SelectionLength = i_SelectionLength + (s_LeftString.Length + s_RightString.Length)
        End If

        Return i_SelectionLength > 0
    End Function

    ''' <summary>
    ''' Adds each comma-separated piece of s_Items, trimmed, to the asset dictionary of e_Type.
    ''' Empty text adds nothing. Two commas in a row yield an empty piece, which is passed on as
    ''' well.
    ''' </summary>
    Private Sub p_UpdateDictionary(ByVal e_Type As clsAssetDictionaries.enumAssetDictionaryType, ByVal s_Items As String)

        If ConnectFunctions.o_G.AssetDictionaries(e_Type) AndAlso s_Items.Length > 0 Then
            For Each s_Item As String In s_Items.Split(New Char() {","c})
                ConnectFunctions.o_G.AssetDictionaries.Item(e_Type).Add(s_Item.Trim)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reloads a combo from the names of an asset dictionary when the remembered revision differs,
    ''' then stores the new revision in the caller's field through the ByRef argument. One routine
    ''' thus serves three combos and their three fields. Example: a field at -99999 with a
    ''' dictionary at revision 7 reloads and becomes 7, and a second call at 7 does nothing. A
    ''' missing dictionary leaves the combo untouched.
    ''' </summary>
    Private Sub p_UpdateCBO(ByVal e_Type As clsAssetDictionaries.enumAssetDictionaryType, ByRef o_CBO As ComboBox, ByRef i_Revision As Integer)
        If ConnectFunctions.o_G.AssetDictionaries.Item(e_Type) IsNot Nothing Then
            If Not i_Revision = ConnectFunctions.o_G.AssetDictionaries.Item(e_Type).Revision Then
                With o_CBO
                    .Items.Clear()
                    For Each s_Item As String In ConnectFunctions.o_G.AssetDictionaries.Item(e_Type).Names
                        .Items.Add(s_Item)
                    Next
                End With
                i_Revision = ConnectFunctions.o_G.AssetDictionaries.Item(e_Type).Revision
            End If
        End If
    End Sub

#Region "Resources"

    ''' <summary>
    ''' Prepares the resources combo for a new map. It autocompletes from its own items, its text is
    ''' cleared, its items reload if the dictionary has moved, and both buttons stay disabled until
    ''' text is typed or an entry is selected in the text box.
    ''' </summary>
    Private Sub p_InitResources()

        p_SetLock(enumControlLocks.clc_txtResources)

        With cboResources
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .SelectedIndex = -1
            .Text = String.Empty

            p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources, cboResources, i__ResourceDictionaryRevision)
            btnAddResource.Enabled = False
            btnRemoveResource.Enabled = False

        End With

        p_ReleaseLock(enumControlLocks.clc_txtResources)

    End Sub

    ''' <summary>
    ''' Fills the resources text box with the trimmed Task.Resources text shared by all selected
    ''' topics, or leaves it empty when they differ. Topics whose read throws are skipped.
    ''' </summary>
    Private Sub p_ReadResources()

        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim s_CommonResources As String = String.Empty
        Dim s_Resources As String

        If f_IsNotLocked(enumControlLocks.clc_txtResources) Then

            If m__SelectedTopics.Count > 0 Then
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    b_Enabled = True
                    s_Resources = String.Empty
                    Try
                        s_Resources = m_Topic.Task.Resources.Trim
                        ' With AccumulateAssets on, each topic's names are also fed to the
                        ' resources dictionary as the topics are read.
                        If ConnectFunctions.o_G.Options.AccumulateAssets Then
                            p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources, s_Resources)
                        End If
                        ' The comparison is on the whole string, so the same names in another
                        ' order count as different. Once the common value is empty it stays empty,
                        ' unless every later topic is empty too.
                        If Not b_TaskFound Then s_CommonResources = s_Resources
                        If Not s_Resources = s_CommonResources Then s_CommonResources = String.Empty
                        b_TaskFound = True
                    Catch ex As Exception

                    End Try
                Next
            End If

            p_SetLock(enumControlLocks.clc_txtResources)
            ' s__Resources records the shown text, so p_WriteResources can tell whether the user
            ' changed it.
            txtResources.Text = IIf(b_TaskFound, s_CommonResources, String.Empty).ToString
            s__Resources = txtResources.Text
            txtResources.Enabled = b_Enabled
            cboResources.Enabled = b_Enabled
            lblResources.Enabled = b_Enabled
            lblResourcesDictionary.Enabled = b_Enabled
            ' Resetting the combo text raises TextChanged, which disables the add button. The
            ' remove button is reset here as well, because no entry is selected any more.
            cboResources.SelectedIndex = -1
            cboResources.Text = String.Empty
            btnAddResource.Enabled = False
            btnRemoveResource.Enabled = False
            p_ReleaseLock(enumControlLocks.clc_txtResources)
        End If


    End Sub

    ''' <summary>
    ''' Appends the combo's text to the list, adding a comma only if the text does not already end
    ''' with one, then a space. Example: "red" plus "green" gives "red, green", and "red," plus
    ''' "green" gives the same. The new text is written at once, and the name is added to the
    ''' dictionary whether or not AccumulateAssets is on.
    ''' </summary>
    Private Sub btnAddResource_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddResource.Click
        Dim s_Resource As String = cboResources.Text.Trim
        Dim s_ResourcesString As String

        If s_Resource.Length > 0 Then
            s_ResourcesString = txtResources.Text.Trim
            If s_ResourcesString.Length > 0 Then
                If Not s_ResourcesString.EndsWith(",") Then
                    s_ResourcesString += ","
                End If
                s_ResourcesString += " "
            End If
            s_ResourcesString += s_Resource
            txtResources.Text = s_ResourcesString

            ' Clearing the combo raises TextChanged, which disables the add button until something
            ' new is typed.
            cboResources.SelectedIndex = -1
            cboResources.Text = String.Empty

            p_WriteResources()

            p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources, s_Resource)
        End If

    End Sub

    ''' <summary>
    ''' Removes every entry that matches the combo text, ignoring case, and rebuilds the list with
    ''' ", " between the remaining entries. This also normalises spacing and drops empty entries.
    ''' Example: "red, Green ,blue" with "green" removed becomes "red, blue".
    ''' </summary>
    Private Sub btnRemoveResource_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveResource.Click
        Dim s_Resource As String = cboResources.Text.Trim
        Dim s_ResourcesString As String
        Dim s_Resources() As String
        Dim I_Index As Integer


        If s_Resource.Length > 0 Then
            s_ResourcesString = txtResources.Text.Trim
            If s_ResourcesString.Length > 0 Then
                s_Resources = txtResources.Text.Trim.Split(New Char() {","c})
                For I_Index = 0 To s_Resources.Length - 1
                    s_Resources(I_Index) = s_Resources(I_Index).Trim
                    If String.Compare(s_Resources(I_Index), s_Resource, True) = 0 Then
                        s_Resources(I_Index) = String.Empty
                    End If
                Next
                s_ResourcesString = String.Empty
                For I_Index = 0 To s_Resources.Length - 1
                    If s_Resources(I_Index).Length > 0 Then
                        If s_ResourcesString.Length > 0 Then
                            s_ResourcesString += ", "
                        End If
                        s_ResourcesString += s_Resources(I_Index)
                    End If
                Next
                txtResources.Text = s_ResourcesString

                cboResources.SelectedIndex = -1
                btnRemoveResource.Enabled = False
                cboResources.Text = String.Empty

                ' The rebuilt text is written even when nothing matched. p_WriteResources skips
                ' the write if the text equals the last shown text.
                p_WriteResources()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Leaving the text box commits whatever was typed.
    ''' </summary>
    Private Sub p_WriteResources(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtResources.LostFocus
        p_WriteResources()
    End Sub

    ''' <summary>
    ''' Mouse-up, double-click and key-up all re-check what the caret or selection covers.
    ''' </summary>
    Private Sub txtResources_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtResources.MouseUp, txtResources.MouseDoubleClick
        p_ResourcesSelectionChanged()
    End Sub

    Private Sub txtResources_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtResources.KeyUp
        p_ResourcesSelectionChanged()
    End Sub

    ''' <summary>
    ''' Finds the whole entry under the caret or selection. If it matches a combo item, ignoring
    ''' case, that item is selected so the remove button acts on it. The remove button is enabled
    ''' only on such a match. Selecting the item also changes the combo text, which enables the add
    ''' button.
    ''' </summary>
    Private Sub p_ResourcesSelectionChanged()

        Dim s_Text As String = txtResources.Text
        Dim I_Start, I_Length As Integer
        Dim s_Selection As String = String.Empty
        Dim b_Matched As Boolean = False

        If f_HasEffectiveSelection(txtResources, I_Start, I_Length) Then
            s_Selection = s_Text.Substring(I_Start, I_Length).Trim

            If s_Selection.Length > 0 Then
                For I_Index As Integer = 0 To cboResources.Items.Count - 1
                    If String.Compare(s_Selection, cboResources.Items(I_Index).ToString, True) = 0 Then
                        cboResources.SelectedIndex = I_Index
                        b_Matched = True
                        Exit For
                    End If
                Next
            End If
        End If
        btnRemoveResource.Enabled = b_Matched
    End Sub

    ''' <summary>
    ''' The add button follows whether the combo has any text, including text set by selecting an
    ''' item.
    ''' </summary>
    Private Sub cboResources_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboResources.TextChanged
        btnAddResource.Enabled = cboResources.Text.Length > 0
    End Sub

    ''' <summary>
    ''' Writes the text box, as it stands, to Task.Resources on every selected topic. The write is
    ''' skipped when the text equals s__Resources.
    ''' </summary>
    Private Sub p_WriteResources()

        Dim s_Resources As String

        If f_IsNotLocked(enumControlLocks.clc_txtResources) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then
                    s_Resources = txtResources.Text

                    If Not s_Resources = s__Resources Then
                        p_SetLock(enumControlLocks.clc_txtResources)
                        Try
                            For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                                m_Topic.Task.Resources = s_Resources
                            Next
                            ' s__Resources is updated only after every topic was written. After an
                            ' exception the same text is tried again on the next write.
                            s__Resources = s_Resources
                        Catch ex As Exception

                        End Try

                        p_ReleaseLock(enumControlLocks.clc_txtResources)

                        ' The dictionary and combo are refreshed even when a topic write threw,
                        ' because these calls sit outside the Try.
                        If ConnectFunctions.o_G.Options.AccumulateAssets Then
                            p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources, s_Resources)
                        End If

                        p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources, cboResources, i__ResourceDictionaryRevision)

                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Contexts"

    ''' <summary>
    ''' Finds, once per map, the text-label marker group whose name equals the contexts resource
    ''' name, ignoring case. The loop does not stop at a match, so with several matches the last one
    ''' wins. While no group exists, the search is repeated on every access.
    ''' </summary>
    Private ReadOnly Property ContextsGroup() As Mindjet.MindManager.Interop.MapMarkerGroup
        Get
            Dim o_Group As Mindjet.MindManager.Interop.MapMarkerGroup

            If m__ContextsGroup Is Nothing AndAlso o__Map IsNot Nothing Then
                For Each o_Group In o__Map.Document.MapMarkerGroups
                    If (o_Group.Type = Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel) AndAlso
                            (String.Compare(o_Group.Name, My.Resources.T_AssetNameContexts, True) = 0) Then
                        m__ContextsGroup = o_Group
                    End If
                Next
            End If

            Return m__ContextsGroup
        End Get
    End Property

    ''' <summary>
    ''' Builds, on first access, the list of trimmed, non-empty marker labels in ContextsGroup. With
    ''' no group the list is empty.
    ''' </summary>
    Private ReadOnly Property LocalContexts() As List(Of String)
        Get
            Dim o_MarkerGroup As Mindjet.MindManager.Interop.MapMarkerGroup
            Dim s_Context As String
            If o__LocalContexts Is Nothing Then
                o__LocalContexts = New List(Of String)

                If ContextsGroup IsNot Nothing Then
                    o_MarkerGroup = ContextsGroup
                    For Each o_Marker As Mindjet.MindManager.Interop.MapMarker In o_MarkerGroup
                        s_Context = o_Marker.Label.Trim
                        If s_Context.Length > 0 Then o__LocalContexts.Add(s_Context)
                    Next
                End If
            End If
            ' Assigning to the property name sets the return value without leaving the getter. The
            ' line below therefore still runs, and the caller gets the list even when the cache is
            ' then dropped.
            LocalContexts = o__LocalContexts
            ' The list is kept only once its group exists.
            If ContextsGroup Is Nothing Then o__LocalContexts = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Drops the cached group and labels so they are found again in the newly activated map, then
    ''' prepares the contexts combo as p_InitResources does for resources.
    ''' </summary>
    Private Sub p_InitContexts()

        p_SetLock(enumControlLocks.clc_txtContexts)

        o__LocalContexts = Nothing
        m__ContextsGroup = Nothing

        With cboContexts
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .SelectedIndex = -1
            .Text = String.Empty

            p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts, cboContexts, i__ContextsDictionaryRevision)
            btnAddContext.Enabled = False
            btnRemoveContext.Enabled = False
        End With

        p_ReleaseLock(enumControlLocks.clc_txtContexts)

    End Sub

    ''' <summary>
    ''' Builds each topic's contexts and merges them across the selection. Topics with no contexts
    ''' are ignored for the common value, so one topic with "home" and one with none show "home".
    ''' Two topics with different lists show nothing.
    ''' </summary>
    Private Sub p_ReadContexts()

        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim s_CommonContexts As String = String.Empty
        Dim s_Contexts As String
        Dim o_ContextList As List(Of String)
        Dim s_Context As String

        If f_IsNotLocked(enumControlLocks.clc_txtContexts) Then

            If m__SelectedTopics.Count > 0 Then
                ' One list is reused for every topic and cleared at the start of each pass.
                o_ContextList = New List(Of String)
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    b_Enabled = True
                    o_ContextList.Clear()

                    ' With RM2Compat on, entries read by Commons.f_ReadRM2Categories with "@" come
                    ' first in the list.
                    If ConnectFunctions.o_G.Options.RM2Compat Then
                        Commons.f_ReadRM2Categories(o_ContextList, m_Topic, True, "@")
                        Commons.f_ReadRM2Categories(o_ContextList, m_Topic, False, "@")
                    End If

                    Try
                        For Each o_TextLabel As Mindjet.MindManager.Interop.TextLabel In m_Topic.TextLabels
                            s_Context = o_TextLabel.Name.Trim
                            If s_Context.Length > 0 Then
                                ' List.Contains compares with case, so a label that differs from a
                                ' marker label only in case is not counted.
                                If LocalContexts.Contains(s_Context) Then
                                    o_ContextList.Add(s_Context)
                                End If
                            End If
                        Next

                        If o_ContextList.Count > 0 Then

                            ' Join gives "a, b" in list order: the RM2Compat entries first, then
                            ' the matching text labels in the topic's label order.
                            s_Contexts = Join(o_ContextList.ToArray, ", ")


                            If ConnectFunctions.o_G.Options.AccumulateAssets Then
                                p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts, s_Contexts)
                            End If
                            If Not b_TaskFound Then s_CommonContexts = s_Contexts
                            If Not s_Contexts = s_CommonContexts Then s_CommonContexts = String.Empty
                            b_TaskFound = True
                        End If

                    Catch ex As Exception

                    End Try
                Next
            End If

            p_SetLock(enumControlLocks.clc_txtContexts)
            txtContexts.Text = IIf(b_TaskFound, s_CommonContexts, String.Empty).ToString
            s__Contexts = txtContexts.Text
            txtContexts.Enabled = b_Enabled
            cboContexts.Enabled = b_Enabled
            lblContexts.Enabled = b_Enabled
            lblContextsDictionary.Enabled = b_Enabled
            cboContexts.SelectedIndex = -1
            cboContexts.Text = String.Empty
            btnAddContext.Enabled = False
            btnRemoveContext.Enabled = False
            p_ReleaseLock(enumControlLocks.clc_txtContexts)
        End If


    End Sub

    ''' <summary>
    ''' Appends like btnAddResource_Click, but passes the whole list to p_UpdateDictionary. That
    ''' routine splits it, so every context in the box is offered to the dictionary.
    ''' </summary>
    Private Sub btnAddContext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddContext.Click
        Dim s_Context As String = cboContexts.Text.Trim
        Dim s_ContextsString As String

        If s_Context.Length > 0 Then
            s_ContextsString = txtContexts.Text.Trim
            If s_ContextsString.Length > 0 Then
                If Not s_ContextsString.EndsWith(",") Then
                    s_ContextsString += ","
                End If
                s_ContextsString += " "
            End If
            s_ContextsString += s_Context

            txtContexts.Text = s_ContextsString

            cboContexts.SelectedIndex = -1
            cboContexts.Text = String.Empty

            p_WriteContexts()

            p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts, s_ContextsString)

        End If
    End Sub

    ''' <summary>
    ''' Does the same case-insensitive removal and rebuild as btnRemoveResource_Click, applied to
    ''' the contexts box.
    ''' </summary>
    Private Sub btnRemoveContext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveContext.Click
        Dim s_Context As String = cboContexts.Text.Trim
        Dim s_ContextsString As String
        Dim s_Contexts() As String
        Dim I_Index As Integer


        If s_Context.Length > 0 Then
            s_ContextsString = txtContexts.Text.Trim
            If s_ContextsString.Length > 0 Then
                s_Contexts = txtContexts.Text.Trim.Split(New Char() {","c})
                For I_Index = 0 To s_Contexts.Length - 1
                    s_Contexts(I_Index) = s_Contexts(I_Index).Trim
                    If String.Compare(s_Contexts(I_Index), s_Context, True) = 0 Then
                        s_Contexts(I_Index) = String.Empty
                    End If
                Next
                s_ContextsString = String.Empty
                For I_Index = 0 To s_Contexts.Length - 1
                    If s_Contexts(I_Index).Length > 0 Then
                        If s_ContextsString.Length > 0 Then
                            s_ContextsString += ", "
                        End If
                        s_ContextsString += s_Contexts(I_Index)
                    End If
                Next
                txtContexts.Text = s_ContextsString

                cboContexts.SelectedIndex = -1
                btnRemoveContext.Enabled = False
                cboContexts.Text = String.Empty

                p_WriteContexts()
            End If
        End If

    End Sub

    Private Sub p_WriteContexts(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtContexts.LostFocus
        p_WriteContexts()
    End Sub

    Private Sub txtContexts_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtContexts.MouseUp, txtContexts.MouseDoubleClick
        p_ContextsSelectionChanged()
    End Sub

    Private Sub txtContexts_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtContexts.KeyUp
        p_ContextsSelectionChanged()
    End Sub

    ''' <summary>
    ''' Does the same matching as p_ResourcesSelectionChanged, against the contexts combo and remove
    ''' button.
    ''' </summary>
    Private Sub p_ContextsSelectionChanged()

        Dim s_Text As String = txtContexts.Text
        Dim I_Start, I_Length As Integer
        Dim s_Selection As String = String.Empty
        Dim b_Matched As Boolean = False

        If f_HasEffectiveSelection(txtContexts, I_Start, I_Length) Then
            s_Selection = s_Text.Substring(I_Start, I_Length).Trim

            If s_Selection.Length > 0 Then
                For I_Index As Integer = 0 To cboContexts.Items.Count - 1
                    If String.Compare(s_Selection, cboContexts.Items(I_Index).ToString, True) = 0 Then
                        cboContexts.SelectedIndex = I_Index
                        b_Matched = True
                        Exit For
                    End If
                Next
            End If
        End If
        btnRemoveContext.Enabled = b_Matched

    End Sub

    Private Sub cboContexts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboContexts.TextChanged
        btnAddContext.Enabled = cboContexts.Text.Length > 0
    End Sub

    ''' <summary>
    ''' Rewrites the contexts of every selected topic from the box. For each topic it first strips
    ''' the "@" entries through Commons.p_StripRM2Categories when RM2Compat is on. It then removes
    ''' every text label that matches a label of the contexts group, and adds one text label per
    ''' listed context. Text labels outside the group stay on the topic.
    ''' </summary>
    Private Sub p_WriteContexts()

        Dim s_Context, s_Contexts As String
        Dim o_ContextList As String()
        Dim I_Index, I_Count As Integer

        If f_IsNotLocked(enumControlLocks.clc_txtContexts) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then
                    s_Contexts = txtContexts.Text
                    If Not s_Contexts = s__Contexts Then

                        ' The box is split at commas and each piece trimmed. Empty pieces are
                        ' skipped when the labels are added.
                        o_ContextList = s_Contexts.Split(New Char() {","c})
                        For I_Index = 0 To o_ContextList.Length - 1
                            o_ContextList(I_Index) = o_ContextList(I_Index).Trim
                        Next

                        p_SetLock(enumControlLocks.clc_txtContexts)
                        Try
                            For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics

                                If ConnectFunctions.o_G.Options.RM2Compat Then
                                    Commons.p_StripRM2Categories(m_Topic, True, "@")
                                    Commons.p_StripRM2Categories(m_Topic, False, "@")
                                End If

                                If m_Topic.TextLabels.Count > 0 AndAlso ContextsGroup IsNot Nothing Then
                                    For Each o_Marker As Mindjet.MindManager.Interop.MapMarker In ContextsGroup
                                        s_Context = o_Marker.Label.Trim
                                        If s_Context.Length > 0 Then
                                            If m_Topic.TextLabels.ContainsTextLabel(o_Marker.Label) Then
                                                m_Topic.TextLabels.RemoveTextLabel(o_Marker.Label)
                                                ' Once the topic has no text labels left, there is
                                                ' nothing more to remove.
                                                If m_Topic.TextLabels.Count = 0 Then Exit For
                                            End If
                                        End If
                                    Next
                                End If

                                For Each s_Context In o_ContextList
                                    s_Context = s_Context.Trim
                                    If s_Context.Length > 0 Then
                                        ' When the map has no markers, the old context labels are
                                        ' still removed but none are added.
                                        If o__Map.HasMarkers Then
                                            m_Topic.TextLabels.AddTextLabel(s_Context, True)
                                            If ContextsGroup IsNot Nothing Then
                                                ' A context new to the map is registered in the
                                                ' marker group and in LocalContexts, so the next
                                                ' topic in the loop does not register it again. The
                                                ' check is case-sensitive, so a name that differs
                                                ' only in case becomes a separate marker.
                                                If Not LocalContexts.Contains(s_Context) Then
                                                    ContextsGroup.AddTextLabelMarker(s_Context)
                                                    LocalContexts.Add(s_Context)
                                                End If
                                            End If
                                        End If

                                    End If
                                Next
                            Next
                            s__Contexts = s_Contexts

                        Catch ex As Exception

                        End Try

                        p_ReleaseLock(enumControlLocks.clc_txtContexts)

                        ' As with resources, the dictionary and combo are refreshed after the lock
                        ' is released, even when a topic write threw.
                        If ConnectFunctions.o_G.Options.AccumulateAssets Then
                            p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts, s_Contexts)
                        End If

                        p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts, cboContexts, i__ContextsDictionaryRevision)

                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Areas"

    ''' <summary>
    ''' Finds the areas marker group the same way ContextsGroup finds the contexts group, matching
    ''' the areas resource name. The last match wins.
    ''' </summary>
    Private ReadOnly Property AreasGroup() As Mindjet.MindManager.Interop.MapMarkerGroup
        Get
            Dim o_Group As Mindjet.MindManager.Interop.MapMarkerGroup

            If m__AreasGroup Is Nothing AndAlso o__Map IsNot Nothing Then
                For Each o_Group In o__Map.Document.MapMarkerGroups
                    If (o_Group.Type = Mindjet.MindManager.Interop.MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel) AndAlso
                            (String.Compare(o_Group.Name, My.Resources.T_AssetNameAreas, True) = 0) Then
                        m__AreasGroup = o_Group
                    End If
                Next
            End If

            Return m__AreasGroup
        End Get
    End Property


    ''' <summary>
    ''' Builds the same lazy label list as LocalContexts, from AreasGroup.
    ''' </summary>
    Private ReadOnly Property LocalAreas() As List(Of String)
        Get
            Dim o_MarkerGroup As Mindjet.MindManager.Interop.MapMarkerGroup
            Dim s_Area As String
            If o__LocalAreas Is Nothing Then
                o__LocalAreas = New List(Of String)

                If AreasGroup IsNot Nothing Then
                    o_MarkerGroup = AreasGroup
                    For Each o_Marker As Mindjet.MindManager.Interop.MapMarker In o_MarkerGroup
                        s_Area = o_Marker.Label.Trim
                        If s_Area.Length > 0 Then o__LocalAreas.Add(s_Area)
                    Next
                End If
            End If
            LocalAreas = o__LocalAreas
            ' The list is kept only once its group exists.
            If AreasGroup Is Nothing Then o__LocalAreas = Nothing
        End Get
    End Property


    ''' <summary>
    ''' Resets the cached group and labels, and prepares the areas combo as p_InitContexts does for
    ''' contexts.
    ''' </summary>
    Private Sub p_InitAreas()

        p_SetLock(enumControlLocks.clc_txtAreas)

        o__LocalAreas = Nothing
        m__AreasGroup = Nothing

        With cboAreas
            .AutoCompleteSource = AutoCompleteSource.ListItems
            .AutoCompleteMode = AutoCompleteMode.SuggestAppend
            .SelectedIndex = -1
            .Text = String.Empty

            p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas, cboAreas, i__AreasDictionaryRevision)
            btnAddArea.Enabled = False
            btnRemoveArea.Enabled = False
        End With

        p_ReleaseLock(enumControlLocks.clc_txtAreas)

    End Sub

    ''' <summary>
    ''' Merges areas as p_ReadContexts merges contexts, but reads the "^" entries and matches
    ''' against LocalAreas.
    ''' </summary>
    Private Sub p_ReadAreas()

        Dim b_TaskFound As Boolean = False
        Dim b_Enabled As Boolean = False
        Dim s_CommonAreas As String = String.Empty
        Dim s_Areas As String
        Dim o_AreaList As List(Of String)
        Dim s_Area As String

        If f_IsNotLocked(enumControlLocks.clc_txtAreas) Then

            If m__SelectedTopics.Count > 0 Then
                o_AreaList = New List(Of String)
                For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
                    b_Enabled = True
                    o_AreaList.Clear()

                    If ConnectFunctions.o_G.Options.RM2Compat Then
                        Commons.f_ReadRM2Categories(o_AreaList, m_Topic, True, "^")
                        Commons.f_ReadRM2Categories(o_AreaList, m_Topic, False, "^")
                    End If

                    Try
                        For Each o_TextLabel As Mindjet.MindManager.Interop.TextLabel In m_Topic.TextLabels
                            s_Area = o_TextLabel.Name.Trim
                            If s_Area.Length > 0 Then
                                If LocalAreas.Contains(s_Area) Then
                                    If s_Area.Length > 0 Then
                                        o_AreaList.Add(s_Area)
                                    End If
                                End If
                            End If
                        Next

                        If o_AreaList.Count > 0 Then

                            s_Areas = Join(o_AreaList.ToArray, ", ")


                            If ConnectFunctions.o_G.Options.AccumulateAssets Then
                                p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas, s_Areas)
                            End If
                            If Not b_TaskFound Then s_CommonAreas = s_Areas
                            If Not s_Areas = s_CommonAreas Then s_CommonAreas = String.Empty
                            b_TaskFound = True
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If

            p_SetLock(enumControlLocks.clc_txtAreas)
            txtAreas.Text = IIf(b_TaskFound, s_CommonAreas, String.Empty).ToString
            s__Areas = txtAreas.Text
            txtAreas.Enabled = b_Enabled
            cboAreas.Enabled = b_Enabled
            lblAreas.Enabled = b_Enabled
            lblAreasDictionary.Enabled = b_Enabled
            cboAreas.SelectedIndex = -1
            cboAreas.Text = String.Empty
            btnAddArea.Enabled = False
            btnRemoveArea.Enabled = False
            p_ReleaseLock(enumControlLocks.clc_txtAreas)

        End If

    End Sub

    ''' <summary>
    ''' Appends to the areas box and feeds the whole list to the dictionary, as btnAddContext_Click
    ''' does.
    ''' </summary>
    Private Sub btnAddArea_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddArea.Click
        Dim s_Area As String = cboAreas.Text.Trim
        Dim s_AreasString As String

        If s_Area.Length > 0 Then
            s_AreasString = txtAreas.Text.Trim
            If s_AreasString.Length > 0 Then
                If Not s_AreasString.EndsWith(",") Then
                    s_AreasString += ","
                End If
                s_AreasString += " "
            End If
            s_AreasString += s_Area

            txtAreas.Text = s_AreasString

            cboAreas.SelectedIndex = -1
            cboAreas.Text = String.Empty

            p_WriteAreas()

            p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas, s_AreasString)

        End If
    End Sub

    ''' <summary>
    ''' Does the same case-insensitive removal and rebuild as the other remove buttons, on the areas
    ''' box.
    ''' </summary>
    Private Sub btnRemoveArea_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveArea.Click
        Dim s_Area As String = cboAreas.Text.Trim
        Dim s_AreasString As String
        Dim s_Areas() As String
        Dim I_Index As Integer

        If s_Area.Length > 0 Then
            s_AreasString = txtAreas.Text.Trim
            If s_AreasString.Length > 0 Then
                s_Areas = txtAreas.Text.Trim.Split(New Char() {","c})
                For I_Index = 0 To s_Areas.Length - 1
                    s_Areas(I_Index) = s_Areas(I_Index).Trim
                    If String.Compare(s_Areas(I_Index), s_Area, True) = 0 Then
                        s_Areas(I_Index) = String.Empty
                    End If
                Next
                s_AreasString = String.Empty
                For I_Index = 0 To s_Areas.Length - 1
                    If s_Areas(I_Index).Length > 0 Then
                        If s_AreasString.Length > 0 Then
                            s_AreasString += ", "
                        End If
                        s_AreasString += s_Areas(I_Index)
                    End If
                Next
                txtAreas.Text = s_AreasString

                cboAreas.SelectedIndex = -1
                btnRemoveArea.Enabled = False
                cboAreas.Text = String.Empty

                p_WriteAreas()
            End If
        End If

    End Sub

    Private Sub p_WriteAreas(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAreas.LostFocus
        p_WriteAreas()
    End Sub

    Private Sub txtAreas_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtAreas.MouseUp, txtAreas.MouseDoubleClick
        p_AreasSelectionChanged()
    End Sub

    Private Sub txtAreas_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAreas.KeyUp
        p_AreasSelectionChanged()
    End Sub

    ''' <summary>
    ''' Does the same entry matching as p_ContextsSelectionChanged, against the areas combo.
    ''' </summary>
    Private Sub p_AreasSelectionChanged()

        Dim s_Text As String = txtAreas.Text
        Dim I_Start, I_Length As Integer
        Dim s_Selection As String = String.Empty
        Dim b_Matched As Boolean = False

        If f_HasEffectiveSelection(txtAreas, I_Start, I_Length) Then
            s_Selection = s_Text.Substring(I_Start, I_Length).Trim

            If s_Selection.Length > 0 Then
                For I_Index As Integer = 0 To cboAreas.Items.Count - 1
                    If String.Compare(s_Selection, cboAreas.Items(I_Index).ToString, True) = 0 Then
                        cboAreas.SelectedIndex = I_Index
                        b_Matched = True
                        Exit For
                    End If
                Next
            End If
        End If
        btnRemoveArea.Enabled = b_Matched

    End Sub

    Private Sub cboAreas_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAreas.TextChanged
        btnAddArea.Enabled = cboAreas.Text.Length > 0
    End Sub

    ''' <summary>
    ''' Rewrites areas as p_WriteContexts rewrites contexts, stripping the "^" entries when
    ''' RM2Compat is on. Here each marker label is trimmed before it is tested and removed.
    ''' </summary>
    Private Sub p_WriteAreas()

        Dim s_Area, s_Areas As String
        Dim o_AreaList As String()
        Dim I_Index, I_Count As Integer

        If f_IsNotLocked(enumControlLocks.clc_txtAreas) Then
            If o__Map IsNot Nothing Then
                If m__SelectedTopics.Count > 0 Then
                    s_Areas = txtAreas.Text
                    If Not s_Areas = s__Areas Then

                        o_AreaList = s_Areas.Split(New Char() {","c})
                        For I_Index = 0 To o_AreaList.Length - 1
                            o_AreaList(I_Index) = o_AreaList(I_Index).Trim
                        Next

                        p_SetLock(enumControlLocks.clc_txtAreas)
                        Try
                            For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics

                                If ConnectFunctions.o_G.Options.RM2Compat Then
                                    Commons.p_StripRM2Categories(m_Topic, True, "^")
                                    Commons.p_StripRM2Categories(m_Topic, False, "^")
                                End If

                                If m_Topic.TextLabels.Count > 0 AndAlso AreasGroup IsNot Nothing Then
                                    For Each o_Marker As Mindjet.MindManager.Interop.MapMarker In AreasGroup
                                        s_Area = o_Marker.Label.Trim
                                        If s_Area.Length > 0 Then
                                            If m_Topic.TextLabels.ContainsTextLabel(s_Area) Then
                                                m_Topic.TextLabels.RemoveTextLabel(s_Area)
                                                If m_Topic.TextLabels.Count = 0 Then Exit For
                                            End If
                                        End If
                                    Next
                                End If

                                For Each s_Area In o_AreaList
                                    If s_Area.Length > 0 Then
                                        If o__Map.HasMarkers Then
                                            m_Topic.TextLabels.AddTextLabel(s_Area, True)
                                            If AreasGroup IsNot Nothing Then
                                                If Not LocalAreas.Contains(s_Area) Then
                                                    AreasGroup.AddTextLabelMarker(s_Area)
                                                    LocalAreas.Add(s_Area)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                            ' s__Areas takes the new text only when every topic was written, so a
                            ' failed write is retried on the next commit.
                            s__Areas = s_Areas
                        Catch ex As Exception

                        End Try
                        p_ReleaseLock(enumControlLocks.clc_txtAreas)

                        If ConnectFunctions.o_G.Options.AccumulateAssets Then
                            p_UpdateDictionary(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas, s_Areas)
                        End If

                        p_UpdateCBO(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas, cboAreas, i__AreasDictionaryRevision)

                    End If

                End If
            End If
        End If
    End Sub

#End Region

#End Region


#Region "Activity Editor"

    ''' <summary>
    ''' Maps the selected tab to a page value, and any other tab reads as tpp_None. Setting
    ''' tpp_None, or the page already shown, changes nothing.
    ''' </summary>
    Friend Property ActivePage() As clsRMPane.enumTaskPanePage
        Get
            If tabControl.SelectedTab Is tabpageActivityEditor Then
                Return clsRMPane.enumTaskPanePage.tpp_ActivityEditor
            ElseIf tabControl.SelectedTab Is tabpageDashboard Then
                Return clsRMPane.enumTaskPanePage.tpp_Dashboard
            Else
                Return clsRMPane.enumTaskPanePage.tpp_None
            End If
        End Get
        Set(ByVal value As clsRMPane.enumTaskPanePage)
            If Not value = ActivePage Then
                Select Case value
                    Case clsRMPane.enumTaskPanePage.tpp_ActivityEditor
                        tabControl.SelectedTab = tabpageActivityEditor
                    Case clsRMPane.enumTaskPanePage.tpp_Dashboard
                        tabControl.SelectedTab = tabpageDashboard
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Switching tabs swaps which toolstrip buttons are shown.
    ''' </summary>
    Private Sub tabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabControl.SelectedIndexChanged
        p_InitToolstrip()
    End Sub

    ''' <summary>
    ''' On the editor page, shows the activity buttons, enabled from the selection's
    ''' CanFinishActivity, CanAddActivity and CanInsertActivity, with Cancel following Finish. On
    ''' the dashboard, shows Refresh, enabled while RefreshableMap is set, and shows Clear and the
    ''' map label only when the tree has nodes. With neither page active, nothing is changed.
    ''' </summary>
    Private Sub p_InitToolstrip()
        Select Case ActivePage
            Case clsRMPane.enumTaskPanePage.tpp_ActivityEditor
                Dim b_Finishable As Boolean = False
                Dim b_Addable As Boolean = False
                Dim b_Insertable As Boolean = False
                ' Without a map, all four activity buttons stay visible but disabled.
                If o__Map IsNot Nothing Then
                    b_Finishable = o__Map.Selection.CanFinishActivity
                    b_Addable = o__Map.Selection.CanAddActivity
                    b_Insertable = o__Map.Selection.CanInsertActivity
                End If

                btnFinish.Enabled = b_Finishable
                btnFinish.Visible = True
                btnCancel.Enabled = b_Finishable
                btnCancel.Visible = True
                btnAdd.Enabled = b_Addable
                btnAdd.Visible = True
                btnInsert.Enabled = b_Insertable
                btnInsert.Visible = True

                btnRefresh.Visible = False
                btnClear.Visible = False
                lblTreeview.Visible = False

            Case clsRMPane.enumTaskPanePage.tpp_Dashboard
                Dim b_IsPopulated As Boolean = treeviewDash.Nodes.Count > 0

                btnFinish.Visible = False
                btnCancel.Visible = False
                btnAdd.Visible = False
                btnInsert.Visible = False

                btnRefresh.Visible = True
                btnRefresh.Enabled = RefreshableMap IsNot Nothing
                btnClear.Visible = True
                btnClear.Enabled = b_IsPopulated

                lblTreeview.Visible = b_IsPopulated
        End Select

    End Sub

#Region "Toolstrip"

    ''' <summary>
    ''' Every toolstrip command first checks Ribbon.f_HasValidLicense(True). Finish and Cancel call
    ''' the same command, with True meaning cancel.
    ''' </summary>
    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        If Ribbon.f_HasValidLicense(True) Then
            Ribbon.p_CmdActivityFinish(False)
        End If

    End Sub


    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Ribbon.f_HasValidLicense(True) Then
            Ribbon.p_CmdActivityFinish(True)
        End If
    End Sub

    ''' <summary>
    ''' The ability is checked again at click time, because the button's state comes from the last
    ''' p_InitToolstrip.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If Ribbon.f_HasValidLicense(True) Then
            If o__Map IsNot Nothing Then
                If o__Map.Selection.CanAddActivity Then Ribbon.p_CmdActionAdd(False)
            End If
        End If

    End Sub

    Private Sub btnInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        If Ribbon.f_HasValidLicense(True) Then
            If o__Map IsNot Nothing Then
                If o__Map.Selection.CanInsertActivity Then Ribbon.p_CmdActionInsert(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Publishes pending edits for the refreshable map and reruns its query. If either step throws,
    ''' Refresh is disabled until p_InitToolstrip enables it again.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        If Ribbon.f_HasValidLicense(True) Then
            If RefreshableMap IsNot Nothing Then
                Try
                    Ribbon.f_QueryPublishEdits(RefreshableMap, True)
                    RefreshableMap.MapQuery.Execute()
                Catch ex As Exception
                    btnRefresh.Enabled = False
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the tree and drops the refreshable map. The property setter then refreshes the
    ''' toolstrip, which disables Refresh and Clear and hides the map label.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        If Ribbon.f_HasValidLicense(True) Then
            treeviewDash.Nodes.Clear()
            RefreshableMap = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Closing only sets RMPane.Activated to False.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ConnectFunctions.o_G.RMPane.Activated = False
    End Sub

    ''' <summary>
    ''' The label brings the document behind the dashboard results to the front.
    ''' </summary>
    Private Sub lblTreeview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTreeview.Click
        If o__RefreshableMap IsNot Nothing Then
            o__RefreshableMap.Document.Activate()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Sets up the dashboard tree with one shared icon. The icon is added under its resource name
    ''' as the key and serves as the default image for nodes and selected nodes. Rows use
    ''' N_cboItemHeight so they match the combo items.
    ''' </summary>
    Private Sub p_TreeViewInit()
        With treeviewDash
            .BorderStyle = BorderStyle.None
            .BackColor = Drawing.Color.White
            .Margin = New Padding(3)
            .ItemHeight = N_cboItemHeight
            .ShowLines = False
            .HotTracking = True


            .Scrollable = True
            .Nodes.Clear()
            .ImageList = New ImageList
            Dim s_Key As String = My.Resources.T_TreeviewIconNone
            .ImageList.Images.Add(s_Key, CType(My.Resources.ResourceManager.GetObject(s_Key), System.Drawing.Bitmap))
            .ImageKey = s_Key
            .SelectedImageKey = s_Key

            .ShowNodeToolTips = True

        End With
    End Sub

    ''' <summary>
    ''' Opens the target of a left-clicked node. Only clicks on a node's image or label count. The
    ''' node's Tag text is split at "#": the first part must be an existing file, which is opened as
    ''' a document. A second part, if present, is a GUID searched for among all topics of that
    ''' document, and the topic found is brought into view.
    ''' </summary>
    Private Sub p_treeviewDash_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeviewDash.MouseClick

        Dim o_Point As Point = New Point(e.X, e.Y)
        Dim m_TVI As TreeViewHitTestInfo = treeviewDash.HitTest(o_Point)
        Dim m_Node As TreeNode

        Select Case m_TVI.Location
            Case TreeViewHitTestLocations.Image, TreeViewHitTestLocations.Label
                m_Node = m_TVI.Node
                If m_Node Is Nothing = False Then
                    Select Case e.Button
                        Case MouseButtons.Left
                            If m_Node.Tag IsNot Nothing Then
                                Dim s_Data As String = m_Node.Tag.ToString
                                If s_Data.Length > 0 Then
                                    Dim s_Array() As String = s_Data.Split("#"c)
                                    If s_Array.Length > 0 Then
                                        ' The file is checked first, so a tag pointing at a
                                        ' missing file does nothing.
                                        If IO.File.Exists(s_Array(0).Trim) Then
                                            Dim o_Map As Mindjet.MindManager.Interop.Document
                                            Dim o_Topic As Mindjet.MindManager.Interop.Topic
                                            ' Errors while opening or searching are swallowed, and
                                            ' the references are dropped in Finally either way.
                                            Try
                                                o_Map = ConnectFunctions.m_MindManager.Documents.Open(s_Array(0).Trim)
                                                If s_Array.Length > 1 Then
                                                    If o_Map IsNot Nothing Then
                                                        o_Topic = o_Map.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics).FindByGuid(s_Array(1).Trim)
                                                        If o_Topic IsNot Nothing Then
                                                            Commons.f_SnapTopicIntoView(o_Topic)
                                                        End If
                                                    End If
                                                End If
                                            Catch ex As Exception
                                            Finally
                                                o_Map = Nothing
                                                o_Topic = Nothing
                                            End Try
                                        End If
                                    End If
                                End If

                            End If
                        ' Right clicks are caught here but do nothing.
                        Case MouseButtons.Right
                    End Select
                End If
                m_Node = Nothing


        End Select


        m_TVI = Nothing
        o_Point = Nothing

    End Sub

    ''' <summary>
    ''' One power-of-two bit per control group, so several locks can be held together in
    ''' e__ControlLockCode. clc_dtpStartDate also guards cboDueDateNotice, and clc_cboRTInfo covers
    ''' both the period spinner and the interval combo.
    ''' </summary>
    Public Enum enumControlLocks As Integer
        clc_None = 0
        clc_cboBlocking = 1
        clc_cboVCOType = 2
        clc_cboCommitted = 4
        clc_cboPriority = 8
        clc_cboPercent = 16
        clc_dtpStartDate = 32
        clc_dtpDueDate = 64
        clc_cboRTInfo = 128
        clc_cboDeadline = 256
        clc_txtResources = 512
        clc_txtContexts = 1024
        clc_txtAreas = 2048
    End Enum


#End Region

End Class
