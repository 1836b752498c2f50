' Presents a modal editor for a saved query: a title, a description, an active flag, and either a
' standard query (select, where and order by texts) or one advanced SQL text. Callers load values
' through the property setters, which also store baselines; when the form closes,
' f_HasUnsavedChanges compares the controls with those baselines unless b__HasUnsavedChanges has
' been forced. Three combo boxes, built from paired value/label arrays, offer column names and SQL
' fragments, and p_InsertText splices the chosen value in at the caret. Toolbar buttons copy and
' paste the query as text, test it against the active document through clsMapQuery and
' frmQueryResults, or clear it after storing recovery text.
Imports System.Collections.Generic
Imports System.Windows.Forms

Friend Class frmQueryEditor

#Region " class variables "

    ''' <summary>
    ''' Baseline values written only by the property setters and compared with the live controls in
    ''' f_HasUnsavedChanges; the getters never read these fields.
    ''' </summary>
    Private s__TitleText As String = String.Empty
    Private s__DescriptionText As String = String.Empty
    Private b__ActiveFlag As Boolean = True
    Private s__SelectText As String = String.Empty
    ''' <summary>
    ''' Pairs of entries: each even index holds the SQL text to insert, and the odd index after it
    ''' holds the label shown. The constructor walks the array with Step 2, so an odd length would
    ''' make its last read run past the end.
    ''' </summary>
    Private s__InsertSelectStrings As String() = _
        {"*", My.Resources.T_Q_All, _
        "vco_type", My.Resources.T_Q_vco_Type, _
        "vco_readonly", My.Resources.T_Q_vco_ReadOnly, _
        "vco_project", My.Resources.T_Q_vco_Project, _
        "vco_subproject", My.Resources.T_Q_vco_Subproject, _
        "vco_summary", My.Resources.T_Q_vco_Summary, _
        "vco_description", My.Resources.T_Q_vco_Description, _
        "vco_xdescription", My.Resources.T_Q_vco_XDescription, _
        "vco_percent", My.Resources.T_Q_vco_Percent, _
        "vco_priority", My.Resources.T_Q_vco_Priority, _
        "vco_priority_raw", My.Resources.T_Q_vco_PriorityRaw, _
        "vco_dtstart", My.Resources.T_Q_vco_DTStart, _
        "vco_dtstart_raw", My.Resources.T_Q_vco_DTStartRaw, _
        "vco_dtend", My.Resources.T_Q_vco_DTEnd, _
        "vco_dtend_raw", My.Resources.T_Q_vco_DTEndRaw, _
        "vco_rt_period", My.Resources.T_Q_vco_RTPeriod, _
        "vco_rt_interval", My.Resources.T_Q_vco_RTInterval, _
        "vco_committed", My.Resources.T_Q_vco_Committed, _
        "vco_committed_raw", My.Resources.T_Q_vco_CommittedRaw, _
        "vco_deadline", My.Resources.T_Q_vco_Deadline, _
        "vco_nextaction", My.Resources.T_Q_vco_NextAction, _
        "sd_id", My.Resources.T_Q_sd_ID, _
        "sd_name", My.Resources.T_Q_sd_Name, _
        "sd_path", My.Resources.T_Q_sd_FilePath, _
        "sd_type", My.Resources.T_Q_sd_DocType, _
        "ast_id", My.Resources.T_Q_ast_ID, _
        "ast_type", My.Resources.T_Q_ast_Type, _
        "ast_inherit", My.Resources.T_Q_ast_Inheritable, _
        "ast_format", My.Resources.T_Q_ast_Format, _
        "ast_group", My.Resources.T_Q_ast_Group, _
        "ast_name", My.Resources.T_Q_ast_Name, _
        "ast_value", My.Resources.T_Q_ast_Value, _
        "ast_role", My.Resources.T_Q_ast_Role, _
        "ast_raw", My.Resources.T_Q_ast_Raw}
    ''' <summary>
    ''' Filled once in the constructor from s__InsertSelectStrings and then bound as the DataSource
    ''' of cboSelect.
    ''' </summary>
    Private o__InsertSelectItems As New List(Of clsSQLCBOItem)
    Private s__WhereText As String = String.Empty
    Private o__InsertWhereItems As New List(Of clsSQLCBOItem)
    ''' <summary>
    ''' Column names followed by ready-made where fragments, built once with String.Format when the
    ''' form is created. For example, "({0} between 0 and 99)" with "vco_percent" gives
    ''' "(vco_percent between 0 and 99)". Enum members are written as their integer values, and
    ''' resource strings are quoted inside like '...'. Pairs whose value is "" act as section
    ''' headings, and the Add button stays disabled for them. The "secondary" fragments are exists
    ''' subqueries on alias v2, correlated to alias v1 on vco_guid and sd_id, so they only work in a
    ''' query that defines both aliases.
    ''' </summary>
    Private s__InsertWhereStrings As String() = _
        {"vco_pk", My.Resources.T_Q_vco_PK, _
        "vco_guid", My.Resources.T_Q_vco_Guid, _
        "vco_type", My.Resources.T_Q_vco_Type, _
        "vco_readonly", My.Resources.T_Q_vco_ReadOnly, _
        "vco_project", My.Resources.T_Q_vco_Project, _
        "vco_subproject", My.Resources.T_Q_vco_Subproject, _
        "vco_summary", My.Resources.T_Q_vco_Summary, _
        "vco_description", My.Resources.T_Q_vco_Description, _
        "vco_xdescription", My.Resources.T_Q_vco_XDescription, _
        "vco_percent", My.Resources.T_Q_vco_Percent, _
        "vco_priority", My.Resources.T_Q_vco_Priority, _
        "vco_priority_raw", My.Resources.T_Q_vco_PriorityRaw, _
        "vco_dtstart", My.Resources.T_Q_vco_DTStart, _
        "vco_dtstart_raw", My.Resources.T_Q_vco_DTStartRaw, _
        "vco_dtend", My.Resources.T_Q_vco_DTEnd, _
        "vco_dtend_raw", My.Resources.T_Q_vco_DTEndRaw, _
        "vco_rt_period", My.Resources.T_Q_vco_RTPeriod, _
        "vco_rt_interval", My.Resources.T_Q_vco_RTInterval, _
        "vco_committed", My.Resources.T_Q_vco_Committed, _
        "vco_committed_raw", My.Resources.T_Q_vco_CommittedRaw, _
        "vco_deadline", My.Resources.T_Q_vco_Deadline, _
        "vco_nextaction", My.Resources.T_Q_vco_NextAction, _
        "sd_id", My.Resources.T_Q_sd_ID, _
        "sd_name", My.Resources.T_Q_sd_Name, _
        "sd_path", My.Resources.T_Q_sd_FilePath, _
        "sd_type", My.Resources.T_Q_sd_DocType, _
        "ast_id", My.Resources.T_Q_ast_ID, _
        "ast_type", My.Resources.T_Q_ast_Type, _
        "ast_inherit", My.Resources.T_Q_ast_Inheritable, _
        "ast_format", My.Resources.T_Q_ast_Format, _
        "ast_group", My.Resources.T_Q_ast_Group, _
        "ast_name", My.Resources.T_Q_ast_Name, _
        "ast_value", My.Resources.T_Q_ast_Value, _
        "ast_role", My.Resources.T_Q_ast_Role, _
        "ast_raw", My.Resources.T_Q_ast_Raw, _
        "", "SQL fragments", _
        String.Format("({0} = 0)", "vco_percent"), "Unstarted task", _
        String.Format("({0} between 0 and 99)", "vco_percent"), "Incomplete task", _
        String.Format("({0} = 100)", "vco_percent"), "Completed task", _
        String.Format("({0} = 1)", "vco_nextaction"), "Next Action", _
        String.Format("({0} is null)", "vco_priority"), "Priority none", _
        String.Format("({0} = 2)", "vco_priority"), "Priority 2", _
        String.Format("({0} in (1, 2))", "vco_priority"), "Priority range", _
        String.Format("({0} = 1)", "vco_deadline"), "Deadline task", _
        String.Format("({0} = 1)", "vco_committed"), "Committed task", _
        String.Format("({0} = 0)", "vco_committed"), "Someday/Maybe task", _
        String.Format("({0} is null)", "vco_dtstart"), "Start date undefined", _
        String.Format("({0} not null)", "vco_dtstart"), "Start date defined", _
        String.Format("({0} is null)", "vco_dtstart_raw"), "Start date raw undefined", _
        String.Format("({0} not null)", "vco_dtstart_raw"), "Start date raw defined", _
        String.Format("(date({0}) <= date('now'))", "vco_dtstart"), "Start date in past", _
        String.Format("(date({0}) > date('now'))", "vco_dtstart"), "Start date in future", _
        String.Format("({0} is null)", "vco_dtend"), "End date undefined", _
        String.Format("({0} not null)", "vco_dtend"), "End date defined", _
        String.Format("({0} is null)", "vco_dtend_raw"), "End date raw undefined", _
        String.Format("({0} not null)", "vco_dtend_raw"), "End date raw defined", _
        String.Format("({0} not null)", "vco_rt_interval"), "Is a repeating task", _
        String.Format("(date({0}) <= date('now'))", "vco_dtend"), "End date in past", _
        String.Format("(date({0}) > date('now'))", "vco_dtend"), "End date in future", _
        String.Format("(date({0}) <= date('now', 'weekday 5'))", "vco_dtend"), "End date by Friday", _
        "", "SQL for Projects and subprojects", _
        String.Format("({0} is null)", "vco_project"), "Project: none", _
        String.Format("({0} not null)", "vco_project"), "Project member", _
        String.Format("({0} is null)", "vco_subproject"), "Subproject: none", _
        String.Format("({0} not null)", "vco_subproject"), "Subproject member", _
        String.Format("({0} = {1})", "vco_type", CInt(clsVCO.enumVCOType.vct_Project).ToString), String.Format("{0} is Project", "vco_type"), _
        String.Format("({0} = {1})", "vco_type", CInt(clsVCO.enumVCOType.vct_Subproject).ToString), String.Format("{0} is Subproject", "vco_type"), _
        String.Format("({0} in ({1}, {2}))", "vco_type", CInt(clsVCO.enumVCOType.vct_Project).ToString, CInt(clsVCO.enumVCOType.vct_Subproject).ToString), String.Format("{0} is Project or Subproject", "vco_type"), _
        String.Format("({0} in ({1}, {2}))", "vco_type", CInt(clsVCO.enumVCOType.vct_Journal).ToString, CInt(clsVCO.enumVCOType.vct_Action).ToString), String.Format("{0} not a Project or Subproject", "vco_type"), _
        "", "SQL for Contact assets", _
        String.Format("(({0} = {1}) and ({2} = {3}) and ({4} like '{5}'))", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityOwner).ToString, "ast_name", My.Resources.T_AssetNameMyName), "Is owned by me (primary)", _
        String.Format("(exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} = {6}) and ({2}.{7} like '{8}') and ({2}.{9} = {1}.{9}) and ({2}.{10} = {1}.{10})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityOwner).ToString, "ast_name", My.Resources.T_AssetNameMyName, "vco_guid", "sd_id"), "Is owned by me (secondary)", _
        String.Format("(exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} = {6}) and ({2}.{7} like '{8}') and ({2}.{9} = {1}.{9}) and ({2}.{10} = {1}.{10})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityProvider).ToString, "ast_name", My.Resources.T_AssetNameMyName, "vco_guid", "sd_id"), "Is provided by me (secondary)", _
        String.Format("(exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} = {6}) and ({2}.{7} like '{8}') and ({2}.{9} = {1}.{9}) and ({2}.{10} = {1}.{10})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityManager).ToString, "ast_name", My.Resources.T_AssetNameMyName, "vco_guid", "sd_id"), "Is managed by me (secondary)", _
        String.Format("({0} = {1})", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString), "Asset is a Contact (primary)", _
        String.Format("({0} = {1})", "ast_role", CInt(clsAsset.enumRole.asr_ActivityPartner).ToString), String.Format("{0} is Activity Partner", "ast_role"), _
        String.Format("({0} = {1})", "ast_role", CInt(clsAsset.enumRole.asr_ActivityOwner).ToString), String.Format("{0} is Activity Owner", "ast_role"), _
        String.Format("({0} = {1})", "ast_role", CInt(clsAsset.enumRole.asr_ActivityProvider).ToString), String.Format("{0} is Activity Provider", "ast_role"), _
        String.Format("({0} = {1})", "ast_role", CInt(clsAsset.enumRole.asr_ActivityManager).ToString), String.Format("{0} is Activity Manager", "ast_role"), _
        String.Format("(({0} = {1}) and ({2} = {3}))", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityOwner).ToString), "Has Activity Owner (primary)", _
        String.Format("(exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} = {6}) and ({2}.{7} = {1}.{7}) and ({2}.{8} = {1}.{8})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityOwner).ToString, "vco_guid", "sd_id"), "Has Activity Owner (secondary)", _
        String.Format("(({0} = {1}) and ({2} = {3}))", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityProvider).ToString), "Has Activity Provider (primary)", _
        String.Format("(exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} = {6}) and ({2}.{7} = {1}.{7}) and ({2}.{8} = {1}.{8})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityProvider).ToString, "vco_guid", "sd_id"), "Has Activity Provider (secondary)", _
        String.Format("(({0} = {1}) and ({2} = {3}))", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityManager).ToString), "Has Activity Manager (primary)", _
        String.Format("(exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} = {6}) and ({2}.{7} = {1}.{7}) and ({2}.{8} = {1}.{8})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Contact).ToString, "ast_role", CInt(clsAsset.enumRole.asr_ActivityManager).ToString, "vco_guid", "sd_id"), "Has Activity Manager (secondary)", _
        "", "SQL for Tag Assets", _
            String.Format("{0} = {1}", "ast_type", CInt(clsAsset.enumType.ast_Tag).ToString), "Asset is a Tag (primary)", _
            String.Format("{0} = {1}", "ast_type", CInt(clsAsset.enumType.ast_Hyperlink).ToString), "Has a Hyperlink (primary)", _
            String.Format("{0} = {1}", "ast_type", CInt(clsAsset.enumType.ast_Query).ToString), "Is a Query (primary)", _
            String.Format("(({0} = {1}) and ({2} like '{3}'))", "ast_type", CInt(clsAsset.enumType.ast_Tag).ToString, "ast_name", "tag name"), "Has named tag (primary)", _
            String.Format("exists (select {0} from {2} where ({2}.{3} in ({4})) and ({2}.{5} like '{6}') and ({2}.{7} = {1}.{7}) and ({2}.{8} = {1}.{8}))", "vco_pk", "v1", _
            "v2", "ast_type", CInt(clsAsset.enumType.ast_Tag).ToString, "ast_name", "tag name", "vco_guid", "sd_id"), "Has named tag (secondary)", _
            String.Format("(({0} = {1}) and ({2} like '{3}'))", "ast_type", CInt(clsAsset.enumType.ast_Tag).ToString, "ast_group", My.Resources.T_AssetNameAreas), "Has an Area asset", _
            String.Format("(not exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} like '{6}') and ({2}.{7} = {1}.{7}) and ({2}.{8} = {1}.{8})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Tag).ToString, "ast_group", My.Resources.T_AssetNameAreas, "vco_guid", "sd_id"), "Has no Area", _
            String.Format("(({0} = {1}) and ({2} like '{3}'))", "ast_type", CInt(clsAsset.enumType.ast_Tag).ToString, "ast_group", My.Resources.T_AssetNameContexts), "Has a Context asset", _
            String.Format("(not exists (select {0} from {2} where ({2}.{3} = {4}) and ({2}.{5} like '{6}') and ({2}.{7} = {1}.{7}) and ({2}.{8} = {1}.{8})))", "vco_pk", "v1", "v2", "ast_type", CInt(clsAsset.enumType.ast_Tag).ToString, "ast_group", My.Resources.T_AssetNameContexts, "vco_guid", "sd_id"), "Has no Context"}

    ''' <summary>
    ''' Baseline for txtOrderby, used in the same way as the other baseline fields.
    ''' </summary>
    Private s__OrderbyText As String = String.Empty
    Private o__InsertOrderbyItems As New List(Of clsSQLCBOItem)
    ''' <summary>
    ''' Order-by choices as value/label pairs. The closing " asc" and " desc" values start with a
    ''' space, unlike the column names.
    ''' </summary>
    Private s__InsertOrderByStrings As String() = _
        {"vco_type", My.Resources.T_Q_vco_Type, _
        "vco_readonly", My.Resources.T_Q_vco_ReadOnly, _
        "vco_project", My.Resources.T_Q_vco_Project, _
        "vco_subproject", My.Resources.T_Q_vco_Subproject, _
        "vco_percent", My.Resources.T_Q_vco_Percent, _
        "vco_priority", My.Resources.T_Q_vco_Priority, _
        "vco_priority_raw", My.Resources.T_Q_vco_PriorityRaw, _
        "vco_dtstart", My.Resources.T_Q_vco_DTStart, _
        "vco_dtstart_raw", My.Resources.T_Q_vco_DTStartRaw, _
        "vco_dtend", My.Resources.T_Q_vco_DTEnd, _
        "vco_dtend_raw", My.Resources.T_Q_vco_DTEndRaw, _
        "vco_rt_period", My.Resources.T_Q_vco_RTPeriod, _
        "vco_rt_interval", My.Resources.T_Q_vco_RTInterval, _
        "vco_committed", My.Resources.T_Q_vco_Committed, _
        "vco_committed_raw", My.Resources.T_Q_vco_CommittedRaw, _
        "vco_deadline", My.Resources.T_Q_vco_Deadline, _
        "vco_nextaction", My.Resources.T_Q_vco_NextAction, _
        "sd_id", My.Resources.T_Q_sd_ID, _
        "sd_name", My.Resources.T_Q_sd_Name, _
        "sd_path", My.Resources.T_Q_sd_FilePath, _
        "sd_type", My.Resources.T_Q_sd_DocType, _
        "ast_type", My.Resources.T_Q_ast_Type, _
        "ast_inherit", My.Resources.T_Q_ast_Inheritable, _
        "ast_format", My.Resources.T_Q_ast_Format, _
        "ast_group", My.Resources.T_Q_ast_Group, _
        "ast_name", My.Resources.T_Q_ast_Name, _
        "ast_value", My.Resources.T_Q_ast_Value, _
        "ast_role", My.Resources.T_Q_ast_Role, _
        "ast_raw", My.Resources.T_Q_ast_Raw, _
        " asc", "Ascending modifier", _
        " desc", "Descending modifier"}

    ''' <summary>
    ''' Baseline for txtAdvSQL; the advanced text is compared for unsaved changes like the standard
    ''' parts.
    ''' </summary>
    Private s__AdvSQLText As String = String.Empty

    ''' <summary>
    ''' Set while p_OrderbySelectionChanged updates chkSubheading, so chkSubheading_CheckedChanged
    ''' does not rewrite txtOrderby in response to those programmatic changes.
    ''' </summary>
    Private b__SubheadingLocked As Boolean = False
    ''' <summary>
    ''' UseDefault means "compare the controls with the baselines". False is set just before a
    ''' deliberate close, so FormClosing does not prompt. True would make f_HasUnsavedChanges always
    ''' report changes.
    ''' </summary>
    Private b__HasUnsavedChanges As TriState = TriState.UseDefault
    ''' <summary>
    ''' Filled by BusinessTopics.f_SetRecoveryText when the query is cleared, and exposed through
    ''' RecoveryText so the caller can read it after an Abort result.
    ''' </summary>
    Private s__RecoveryText As String = String.Empty

#End Region
    ''' <summary>
    ''' Sets the toolbar tips and binds each combo box to the list built from its paired string
    ''' array.
    ''' </summary>
    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        With Me
            ' Tooltips pass through Ribbon.f_CropShortcut before display.
            tsBtnClear.ToolTipText = Ribbon.f_CropShortcut(My.Resources.T_QBT_ClearTip)
            tsBtnCopy.ToolTipText = Ribbon.f_CropShortcut(My.Resources.T_QBT_CopyTip)
            tsBtnPaste.ToolTipText = Ribbon.f_CropShortcut(My.Resources.T_QBT_PasteTip)
            tsBtnTest.ToolTipText = Ribbon.f_CropShortcut(My.Resources.T_QBT_TestTip)
        End With

        ' For i = 0 the pair is ("*", label), for i = 2 it is ("vco_type", label), and so on: the
        ' value always comes first and its label second.
        For i_SQLStringIndex As Integer = 0 To s__InsertSelectStrings.Length - 1 Step 2
            o__InsertSelectItems.Add(New clsSQLCBOItem(s__InsertSelectStrings(i_SQLStringIndex), s__InsertSelectStrings(i_SQLStringIndex + 1)))
        Next i_SQLStringIndex
        ' The list is complete before binding; a plain List(Of T) does not notify the control of
        ' later additions, so items added after this line would not appear.
        cboSelect.DataSource = o__InsertSelectItems
        ' The combo shows DisplayText and returns ValueText as SelectedValue, and p_InsertText
        ' inserts that value.
        cboSelect.DisplayMember = "DisplayText"
        cboSelect.ValueMember = "ValueText"

        For i_SQLStringIndex As Integer = 0 To s__InsertWhereStrings.Length - 1 Step 2
            o__InsertWhereItems.Add(New clsSQLCBOItem(s__InsertWhereStrings(i_SQLStringIndex), s__InsertWhereStrings(i_SQLStringIndex + 1)))
        Next i_SQLStringIndex
        cboWhere.DataSource = o__InsertWhereItems
        cboWhere.DisplayMember = "DisplayText"
        cboWhere.ValueMember = "ValueText"

        For i_SQLStringIndex As Integer = 0 To s__InsertOrderByStrings.Length - 1 Step 2
            o__InsertOrderbyItems.Add(New clsSQLCBOItem(s__InsertOrderByStrings(i_SQLStringIndex), s__InsertOrderByStrings(i_SQLStringIndex + 1)))
        Next i_SQLStringIndex
        cboOrderby.DataSource = o__InsertOrderbyItems
        cboOrderby.DisplayMember = "DisplayText"
        cboOrderby.ValueMember = "ValueText"

    End Sub

    ''' <summary>
    ''' Clears every field through the property setters, so the baselines are cleared as well and
    ''' the form reads as unchanged. ActiveFlag is set before the Add buttons are disabled. Setting
    ''' it to True can run p_EnableQueryEditing, which enables those buttons, so the later lines
    ''' decide their final state.
    ''' </summary>
    Friend Sub Reset()
        TitleText = String.Empty
        DescriptionText = String.Empty
        ActiveFlag = True
        SelectText = String.Empty
        ' SelectedIndex = -1 deselects the bound item, and ResetText clears any typed text left in
        ' the combo.
        cboSelect.SelectedIndex = -1
        cboSelect.ResetText()
        btnSelect.Enabled = False
        WhereText = String.Empty
        cboWhere.SelectedIndex = -1
        cboWhere.ResetText()
        btnWhere.Enabled = False
        OrderbyText = String.Empty
        cboOrderby.SelectedIndex = -1
        cboOrderby.ResetText()
        btnOrderby.Enabled = False
        ' The subheading box stays off until the caret sits inside an order-by term.
        chkSubheading.Checked = False
        chkSubheading.Enabled = False
        AdvSQLText = String.Empty
        ' Returns to comparison mode in case an earlier Save or Clear set the flag to False.
        b__HasUnsavedChanges = TriState.UseDefault
    End Sub
    ''' <summary>
    ''' Holds text only after a successful Clear; otherwise it is the empty string set at
    ''' construction.
    ''' </summary>
    Friend ReadOnly Property RecoveryText() As String
        Get
            Return s__RecoveryText
        End Get
    End Property
    ''' <summary>
    ''' The getter reads the control, so it reflects user edits. The setter also stores the baseline
    ''' and puts the caret at the start with nothing selected.
    ''' </summary>
    Friend Property TitleText() As String
        Get
            Return txtTitle.Text
        End Get
        Set(ByVal Value As String)
            s__TitleText = Value
            txtTitle.Text = Value
            txtTitle.SelectionStart = 0
            txtTitle.SelectionLength = 0
        End Set
    End Property
    Friend Property DescriptionText() As String
        Get
            Return txtDescription.Text
        End Get
        Set(ByVal Value As String)
            s__DescriptionText = Value
            txtDescription.Text = Value
            txtDescription.SelectionStart = 0
            txtDescription.SelectionLength = 0
        End Set
    End Property
    Friend Property ActiveFlag() As Boolean
        Get
            Return chkActive.Checked
        End Get
        Set(ByVal Value As Boolean)
            b__ActiveFlag = Value
            chkActive.Checked = Value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as TitleText. A non-empty value also switches to the standard tab.
    ''' </summary>
    Friend Property SelectText() As String
        Get
            Return txtSelect.Text
        End Get
        Set(ByVal Value As String)
            s__SelectText = Value
            txtSelect.Text = Value
            txtSelect.SelectionStart = 0
            txtSelect.SelectionLength = 0
            ' When several setters receive non-empty text, the tab chosen by the last of them
            ' stays selected.
            If txtSelect.Text.Length > 0 Then tabQuery.SelectedIndex = tabQuery.TabPages.IndexOf(tabStandard)
        End Set
    End Property
    Friend Property WhereText() As String
        Get
            Return txtWhere.Text
        End Get
        Set(ByVal Value As String)
            s__WhereText = Value
            txtWhere.Text = Value
            txtWhere.SelectionStart = 0
            txtWhere.SelectionLength = 0
            If txtWhere.Text.Length > 0 Then tabQuery.SelectedIndex = tabQuery.TabPages.IndexOf(tabStandard)
        End Set
    End Property
    Friend Property OrderbyText() As String
        Get
            Return txtOrderby.Text
        End Get
        Set(ByVal Value As String)
            s__OrderbyText = Value
            txtOrderby.Text = Value
            txtOrderby.SelectionStart = 0
            txtOrderby.SelectionLength = 0
            If txtOrderby.Text.Length > 0 Then tabQuery.SelectedIndex = tabQuery.TabPages.IndexOf(tabStandard)
        End Set
    End Property
    ''' <summary>
    ''' A non-empty value switches to the advanced tab. Whether the standard or the advanced tab
    ''' ends up showing depends on the order in which the caller sets these properties.
    ''' </summary>
    Friend Property AdvSQLText() As String
        Get
            Return txtAdvSQL.Text
        End Get
        Set(ByVal Value As String)
            s__AdvSQLText = Value
            txtAdvSQL.Text = Value
            txtAdvSQL.SelectionStart = 0
            txtAdvSQL.SelectionLength = 0
            If txtAdvSQL.Text.Length > 0 Then tabQuery.SelectedIndex = tabQuery.TabPages.IndexOf(tabAdvanced)
        End Set
    End Property
    ''' <summary>
    ''' Returns the form's centre point, not its top-left corner; i_Height and i_Width are not
    ''' written. For example, Top 100 and Height 400 give i_Top = 300.
    ''' </summary>
    Friend Sub GetPosition(ByRef i_Top As Integer, ByRef i_Left As Integer, ByRef i_Height As Integer, ByRef i_Width As Integer)
        i_Top = Me.Top + CInt(Me.Height / 2)
        i_Left = Me.Left + CInt(Me.Width / 2)
    End Sub
    ''' <summary>
    ''' Expects a centre point, as produced by GetPosition. A negative top or left selects
    ''' CenterParent; otherwise the form is placed manually at that centre minus half its own size.
    ''' For example, i_Top 300 and Height 400 give Top 100. CInt rounds half to even, so a height of
    ''' 401 subtracts 200.
    ''' </summary>
    Friend Sub SetPosition(ByRef i_Top As Integer, ByRef i_Left As Integer, ByRef i_Height As Integer, ByRef i_Width As Integer)
        If i_Top < 0 Or i_Left < 0 Then
            Me.StartPosition = FormStartPosition.CenterParent
        Else
            Me.StartPosition = FormStartPosition.Manual
        End If
        ' Each coordinate is applied on its own, so a valid top with a negative left still moves
        ' the form vertically even though StartPosition is CenterParent.
        If i_Top >= 0 Then Me.Top = i_Top - CInt(Me.Height / 2)
        If i_Left >= 0 Then Me.Left = i_Left - CInt(Me.Width / 2)
    End Sub
    ''' <summary>
    ''' Unchecking Active greys out all query editing; checking it enables editing again.
    ''' </summary>
    Private Sub chkActive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkActive.CheckedChanged
        p_EnableQueryEditing(chkActive.Checked)
    End Sub
    ''' <summary>
    ''' Enabling also switches on the three Add buttons whether or not their combos hold a usable
    ''' selection. The title, description, Save and toolbar buttons other than Test are not
    ''' affected.
    ''' </summary>
    Private Sub p_EnableQueryEditing(ByVal b_Enable As Boolean)
        grpSelect.Enabled = b_Enable
        txtSelect.Enabled = b_Enable
        cboSelect.Enabled = b_Enable
        btnSelect.Enabled = b_Enable
        grpWhere.Enabled = b_Enable
        txtWhere.Enabled = b_Enable
        cboWhere.Enabled = b_Enable
        btnWhere.Enabled = b_Enable
        grpWhere.Enabled = b_Enable
        txtOrderby.Enabled = b_Enable
        chkSubheading.Enabled = b_Enable
        grpOrderby.Enabled = b_Enable
        cboOrderby.Enabled = b_Enable
        btnOrderby.Enabled = b_Enable
        txtAdvSQL.Enabled = b_Enable
        tsBtnTest.Enabled = b_Enable
    End Sub
    ''' <summary>
    ''' The Add button is enabled only for a selected item with a non-empty value, so section
    ''' headings such as "SQL fragments" cannot be inserted.
    ''' </summary>
    Private Sub cboSelect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSelect.SelectedIndexChanged
        Dim b_Enabled As Boolean = False
        If cboSelect.SelectedIndex >= 0 AndAlso cboSelect.SelectedValue.ToString.Length > 0 Then b_Enabled = True
        btnSelect.Enabled = b_Enabled
    End Sub
    Private Sub cboWhere_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWhere.SelectedIndexChanged
        Dim b_Enabled As Boolean = False
        If cboWhere.SelectedIndex >= 0 AndAlso cboWhere.SelectedValue.ToString.Length > 0 Then b_Enabled = True
        btnWhere.Enabled = b_Enabled
    End Sub
    Private Sub cboOrderby_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboOrderby.SelectedIndexChanged
        Dim b_Enabled As Boolean = False
        If cboOrderby.SelectedIndex >= 0 AndAlso cboOrderby.SelectedValue.ToString.Length > 0 Then b_Enabled = True
        btnOrderby.Enabled = b_Enabled
    End Sub
    ''' <summary>
    ''' Select and order-by values are joined as comma lists.
    ''' </summary>
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        p_InsertText(cboSelect, txtSelect, True)
    End Sub
    ''' <summary>
    ''' Where values are joined with spaces instead of commas.
    ''' </summary>
    Private Sub btnWhere_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWhere.Click
        p_InsertText(cboWhere, txtWhere, False)
    End Sub
    Private Sub btnOrderby_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOrderby.Click
        p_InsertText(cboOrderby, txtOrderby, True)
    End Sub
    ''' <summary>
    ''' Replaces the textbox's current selection with the combo's value and adds separators where
    ''' needed. For example, txtSelect "vco_type" with the caret at 8 and value "sd_name" becomes
    ''' "vco_type, sd_name". For where text "x and ()" with the caret at 7, the fragment goes in
    ''' with no spaces because "(" and ")" surround it. Nothing happens when no item is selected or
    ''' its value is empty.
    ''' </summary>
    Private Sub p_InsertText(ByVal o_CBO As ComboBox, ByVal o_TextBox As TextBox, ByVal b_IsCommaList As Boolean)

        Dim s_InsertText As String
        Dim s_CurrentText As String
        Dim i_SelectionStart As Integer
        Dim i_SelectionLength As Integer
        Dim s_LeftHandSide As String
        Dim s_RightHandSide As String

        If o_CBO.SelectedIndex >= 0 Then

            s_InsertText = o_CBO.SelectedValue.ToString

            If s_InsertText.Length > 0 Then

                s_CurrentText = o_TextBox.Text
                i_SelectionStart = o_TextBox.SelectionStart
                i_SelectionLength = o_TextBox.SelectionLength

                ' Whatever was selected is dropped; only the text before and after the selection
                ' survives.
                s_LeftHandSide = s_CurrentText.Substring(0, i_SelectionStart)
                s_RightHandSide = s_CurrentText.Substring(i_SelectionStart + i_SelectionLength, _
                    s_CurrentText.Length - (i_SelectionStart + i_SelectionLength))

                ' Leading separators are considered only when text precedes the caret.
                If i_SelectionStart > 0 Then
                    If b_IsCommaList Then
                        ' The left side is trimmed before the check, so "a, " already counts as
                        ' ending with a comma and gets no second comma.
                        If s_LeftHandSide.Length > 0 AndAlso Not s_LeftHandSide.Trim.EndsWith(",") Then s_InsertText = ", " & s_InsertText
                    Else
                        ' For where text only the single raw character before the caret is tested:
                        ' "(" or a space needs no padding, and anything else gets one space.
                        Select Case s_CurrentText.Substring(i_SelectionStart - 1, 1)
                            Case "(", " "
                                ' do nothing
                            Case Else
                                s_InsertText = " " & s_InsertText
                        End Select
                    End If
                End If
                ' Trailing separators are considered only when text follows the selection. The
                ' mirror rule applies here: ")" or a space needs no padding.
                If i_SelectionStart + i_SelectionLength < s_CurrentText.Length Then

                    If b_IsCommaList Then
                        ' A right side starting with a comma (after trimming) gets no extra comma;
                        ' otherwise ", " is appended to the inserted value.
                        If s_RightHandSide.Length > 0 AndAlso Not s_RightHandSide.Trim.StartsWith(",") Then s_InsertText &= ", "
                    Else
                        Select Case s_CurrentText.Substring(i_SelectionStart + i_SelectionLength, 1)
                            Case ")", " "
                                ' do nothing
                            Case Else
                                s_InsertText &= " "
                        End Select
                    End If


                End If

                ' The caret goes after the inserted value including any added separators. In the
                ' select example it lands at 17, just after "sd_name".
                o_TextBox.Text = s_LeftHandSide & s_InsertText & s_RightHandSide
                o_TextBox.SelectionStart = i_SelectionStart + s_InsertText.Length
                o_TextBox.SelectionLength = 0

            End If

        End If

    End Sub
    ''' <summary>
    ''' Mouse and key events both re-check which order-by term the caret is in, so the subheading
    ''' box follows the caret.
    ''' </summary>
    Private Sub txtOrderby_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtOrderby.MouseDoubleClick, txtOrderby.MouseUp
        p_OrderbySelectionChanged()
    End Sub
    Private Sub txtOrderby_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtOrderby.KeyUp
        p_OrderbySelectionChanged()
    End Sub
    ''' <summary>
    ''' Enables chkSubheading only when the caret or selection covers a real term, and checks it
    ''' when that term is entirely uppercase. For example, "VCO_TYPE" checks it and "vco_type"
    ''' unchecks it. The lock keeps those Checked changes from rewriting the text.
    ''' </summary>
    Private Sub p_OrderbySelectionChanged()

        Dim s_OrderbyText As String = txtOrderby.Text
        Dim i_SelectionStart As Integer = 0
        Dim i_SelectionLength As Integer = 0
        Dim s_Selection As String = String.Empty

        b__SubheadingLocked = True

        If f_HasEffectiveSelection(i_SelectionStart, i_SelectionLength) Then
            s_Selection = s_OrderbyText.Substring(i_SelectionStart, i_SelectionLength)
            chkSubheading.Enabled = True
            chkSubheading.Checked = (s_Selection.ToUpper = s_Selection)
        Else
            chkSubheading.Enabled = False
            chkSubheading.Checked = False
        End If

        b__SubheadingLocked = False

    End Sub
    ''' <summary>
    ''' Widens the selection to the whole comma- or space-delimited term. Example with "vco_type,
    ''' sd_name" and the caret at 12, length 0: the left part trims to "sd" and the right part to
    ''' "_name", so start becomes 10 and length 7, which covers "sd_name". A caret with nothing
    ''' selected at the very start or end of a term yields False, because one side is empty.
    ''' </summary>
    Private Function f_HasEffectiveSelection(ByRef i_SelectionStart As Integer, ByRef i_SelectionLength As Integer) As Boolean

        ' returns true and adjusts i_SelectionStart and i_SelectionLength if substring defined by
        ' txtOrderby.SelectionStart and txtOrderby.SelectionLength contains more than just whitespace and commas

        ' does not modify txtOrderby.SelectionStart or txtOrderby.SelectionLength

        Dim s_OrderbyText As String = txtOrderby.Text
        Dim s_Left As String = String.Empty
        Dim s_Middle As String = String.Empty
        Dim s_Right As String = String.Empty
        Dim i_Offset As Integer

        i_SelectionStart = txtOrderby.SelectionStart
        i_SelectionLength = txtOrderby.SelectionLength

        If s_OrderbyText.Length > 0 Then
            ' The three parts are the text before, inside and after the current selection; any
            ' part left at String.Empty was out of range.
            If i_SelectionStart > 0 Then s_Left = s_OrderbyText.Substring(0, i_SelectionStart)
            If i_SelectionLength > 0 Then s_Middle = s_OrderbyText.Substring(i_SelectionStart, i_SelectionLength)
            If i_SelectionStart + i_SelectionLength < s_OrderbyText.Length Then s_Right = s_OrderbyText.Substring(i_SelectionStart + i_SelectionLength, s_OrderbyText.Length - (i_SelectionStart + i_SelectionLength))
        End If


        If s_Left.Length > 0 Then
            ' Scans left for the nearest space or comma. If none is found the loop ends with
            ' i_Offset = -1, and the whole left part is kept.
            For i_Offset = s_Left.Length - 1 To 0 Step -1
                If " ,".Contains(s_Left.Substring(i_Offset, 1)) Then Exit For
            Next i_Offset
            s_Left = s_Left.Substring(i_Offset + 1, s_Left.Length - (i_Offset + 1))
        End If

        If s_Right.Length > 0 Then
            ' Scans right for the nearest separator. If none is found i_Offset ends at the length,
            ' and the whole right part is kept.
            For i_Offset = 0 To s_Right.Length - 1
                If " ,".Contains(s_Right.Substring(i_Offset, 1)) Then Exit For
            Next i_Offset
            s_Right = s_Right.Substring(0, i_Offset)
        End If

        If s_Middle.Length > 0 Then
            ' A selection that already begins or ends on a separator is not extended on that side.
            If " ,".Contains(s_Middle.Substring(0, 1)) Then s_Left = String.Empty
            If " ,".Contains(s_Middle.Substring(s_Middle.Length - 1, 1)) Then s_Right = String.Empty
        End If

        ' Widens when the selection holds non-blank text, or when an empty selection sits strictly
        ' inside a term with characters on both sides.
        If s_Middle.Trim.Length > 0 Or (s_Middle.Length = 0 And s_Left.Length > 0 And s_Right.Length > 0) Then
            i_SelectionStart -= s_Left.Length
            i_SelectionLength += s_Left.Length + s_Right.Length
        End If

        Return (i_SelectionLength > 0)

    End Function
    ''' <summary>
    ''' Rewrites the case of txtOrderby when the user toggles the box. Checking uppercases every
    ''' character from the start of the text through the end of the term. Unchecking lowercases from
    ''' the term's start to the end of the text. For example, with "a, b, c" and the caret in b,
    ''' checking gives "A, B, c"; with "A, B, C", unchecking gives "A, b, c".
    ''' </summary>
    Private Sub chkSubheading_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSubheading.CheckedChanged

        Dim s_Orderby As String
        Dim i_SelectionStart As Integer
        Dim i_SelectionLength As Integer

        ' Skipped while p_OrderbySelectionChanged is only syncing the checkbox with the caret.
        If Not b__SubheadingLocked Then

            s_Orderby = txtOrderby.Text
            i_SelectionStart = 0
            i_SelectionLength = 0

            If f_HasEffectiveSelection(i_SelectionStart, i_SelectionLength) Then

                With txtOrderby

                    If chkSubheading.Checked Then
                        .Text = s_Orderby.Substring(0, i_SelectionStart + i_SelectionLength).ToUpper & _
                            s_Orderby.Substring(i_SelectionStart + i_SelectionLength, s_Orderby.Length - (i_SelectionStart + i_SelectionLength))
                    Else
                        .Text = s_Orderby.Substring(0, i_SelectionStart) & s_Orderby.Substring(i_SelectionStart).ToLower
                    End If
                    ' Selects the whole term and returns focus to the textbox so the user sees
                    ' what changed.
                    .SelectionStart = i_SelectionStart
                    .SelectionLength = i_SelectionLength
                    .Focus()

                End With

            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies the controls into the caller's structure (ByRef) and returns
    ''' BusinessTopics.f_HasQueryData for it. The callers in this form ignore that return value.
    ''' </summary>
    Private Function f_QueryDataFromForm(ByRef v_QueryData As BusinessTopics.structQueryData) As Boolean
        v_QueryData.b_Active = Utilities.f_BoolToTristate(chkActive.Checked)
        v_QueryData.s_Title = txtTitle.Text
        v_QueryData.s_Description = txtDescription.Text
        v_QueryData.s_SelectClause = txtSelect.Text
        v_QueryData.s_WhereClause = txtWhere.Text
        v_QueryData.s_OrderByClause = txtOrderby.Text
        v_QueryData.s_AdvSQL = txtAdvSQL.Text
        Return BusinessTopics.f_HasQueryData(v_QueryData)
    End Function

    ''' <summary>
    ''' Writes the controls directly rather than through the properties, so the baselines keep their
    ''' old values. Under UseDefault, pasted content therefore counts as unsaved.
    ''' </summary>
    Private Sub p_QueryDataToForm(ByRef v_QueryData As BusinessTopics.structQueryData)
        chkActive.Checked = Utilities.f_TristateToBool(v_QueryData.b_Active)
        ' Line breaks in the title are replaced by spaces.
        txtTitle.Text = v_QueryData.s_Title.Replace(vbCrLf, " ")
        txtDescription.Text = v_QueryData.s_Description
        txtSelect.Text = v_QueryData.s_SelectClause
        txtWhere.Text = v_QueryData.s_WhereClause
        txtOrderby.Text = v_QueryData.s_OrderByClause
        txtAdvSQL.Text = v_QueryData.s_AdvSQL
    End Sub
    ''' <summary>
    ''' Serialises the current form contents with BusinessTopics.f_QueryToString and places the
    ''' result on the clipboard as text.
    ''' </summary>
    Private Sub tsBtnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsBtnCopy.Click
        Dim v_QueryData As New BusinessTopics.structQueryData
        f_QueryDataFromForm(v_QueryData)
        Clipboard.SetText(BusinessTopics.f_QueryToString(v_QueryData))
    End Sub
    ''' <summary>
    ''' Does nothing when the clipboard holds no text. Text that f_QueryFromString rejects produces
    ''' a warning and leaves the form unchanged.
    ''' </summary>
    Private Sub tsBtnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsBtnPaste.Click
        Dim v_QueryData As New BusinessTopics.structQueryData
        If Clipboard.ContainsText Then
            If BusinessTopics.f_QueryFromString(Clipboard.GetText, v_QueryData) Then
                p_QueryDataToForm(v_QueryData)
            Else
                Commons.f_MessageBox("Clipboard does not contain a valid query", MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The form closes with DialogResult.Abort only when recovery text was produced. The flag is
    ''' set to False first so FormClosing does not ask to save; the caller can then read
    ''' RecoveryText.
    ''' </summary>
    Private Sub tsBtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsBtnClear.Click
        Dim v_QueryData As New BusinessTopics.structQueryData
        f_QueryDataFromForm(v_QueryData)
        If BusinessTopics.f_SetRecoveryText(v_QueryData, s__RecoveryText) Then
            b__HasUnsavedChanges = TriState.False
            Me.DialogResult = DialogResult.Abort
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Builds the test SQL from the current texts, then runs it in a loop: each pass validates the
    ''' form, executes, and shows the results dialog. If the user edits the query in that dialog,
    ''' the edited text is run again; the loop ends when the dialog returns the query unchanged. The
    ''' edited text is never copied back into the editor.
    ''' </summary>
    Private Sub tsBtnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsBtnTest.Click

        Dim s_ErrorLog As New List(Of String)
        Dim s_TestQuery As String
        Dim fr_QueryResults As New frmQueryResults
        Dim o_Document0 As Mindjet.MindManager.Interop.Document = ConnectFunctions.m_MindManager.ActiveDocument
        Dim o_Database As clsDatabase = ConnectFunctions.o_G.Database
        Dim o_MapQuery As clsMapQuery

        s_TestQuery = o_Database.f_AssembleQuery(clsDatabase.enumQueryClass.qcs_Test, SelectText, WhereText, OrderbyText, AdvSQLText)

        While True

            fr_QueryResults.Query = s_TestQuery

            ' Validation checks the form fields, not s_TestQuery, so an edited test query still
            ' fails when the form itself is invalid.
            If Not f_QueryIsValid(s_ErrorLog) Then
                fr_QueryResults.SetError(My.Resources.T_TestQueryError, Join(s_ErrorLog.ToArray, vbCrLf))
            Else

                ' Calls Ribbon.f_QueryPublishEdits for the active document's map before every
                ' execution.
                Ribbon.f_QueryPublishEdits(ConnectFunctions.o_G.Maps(o_Document0, False), True)

                ' A fresh clsMapQuery is used on each pass and set up in this order: Reset, target
                ' document, query text, Execute.
                o_MapQuery = New clsMapQuery
                o_MapQuery.Reset()
                o_MapQuery.QueryDocument = o_Document0
                o_MapQuery.TestQuery = s_TestQuery
                o_MapQuery.Execute()
                ' Errors take precedence over data; a run with neither error nor table is reported
                ' as "No data".
                If o_MapQuery.HasErrors Then
                    fr_QueryResults.SetError(My.Resources.T_TestQueryError, Join(o_MapQuery.ErrorLog.ToArray, vbCrLf))
                ElseIf o_MapQuery.HasDataTable Then
                    fr_QueryResults.SetDataTable(My.Resources.T_TestQueryResults, o_MapQuery.QueryDataTable)
                Else
                    fr_QueryResults.SetError(My.Resources.T_TestQueryError, "No data")
                End If
                ' Each pass destroys its query object before the dialog is shown.
                o_MapQuery.Destroy()
                o_MapQuery = Nothing

            End If

            fr_QueryResults.ShowDialog()

            If fr_QueryResults.Query = s_TestQuery Then
                Exit While
            Else
                s_TestQuery = fr_QueryResults.Query
            End If

        End While

        fr_QueryResults.Dispose()
        fr_QueryResults = Nothing
        o_Document0 = Nothing

    End Sub
    ''' <summary>
    ''' Sets the flag to False before closing so FormClosing closes without prompting. On a
    ''' validation failure the form stays open and lists the errors.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim s_ErrorLog As New List(Of String)

        If f_QueryIsValid(s_ErrorLog) Then
            b__HasUnsavedChanges = TriState.False
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MsgBox(Join(s_ErrorLog.ToArray, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.T_AppNameShort)
        End If

    End Sub
    ''' <summary>
    ''' Clears the list first so the caller's list can be reused, then collects every problem rather
    ''' than stopping at the first. A title is required even for an advanced query, and standard and
    ''' advanced texts may not both be filled in. For example, a where text of "(a = 1" adds an
    ''' unbalanced-brackets error.
    ''' </summary>
    Private Function f_QueryIsValid(ByVal s_Errors As List(Of String)) As Boolean

        s_Errors.Clear()
        If txtTitle.Text.Trim.Length = 0 Then s_Errors.Add(String.Format("Query has no title"))
        If txtAdvSQL.Text.Trim.Length > 0 And (txtSelect.Text.Trim.Length > 0 Or txtWhere.Text.Trim.Length > 0 Or txtOrderby.Text.Trim.Length > 0) Then
            s_Errors.Add("Both standard and advanced queries are defined: only one should be used")
        End If

        ' The advanced SQL text is not bracket-checked.
        If f_NetBrackets(txtSelect.Text) <> 0 Then s_Errors.Add(String.Format("""{0}"" contains unbalanced brackets", txtSelect.Text))
        If f_NetBrackets(txtWhere.Text) <> 0 Then s_Errors.Add(String.Format("""{0}"" contains unbalanced brackets", txtWhere.Text))
        If f_NetBrackets(txtOrderby.Text) <> 0 Then s_Errors.Add(String.Format("""{0}"" contains unbalanced brackets", txtOrderby.Text))

        Return s_Errors.Count = 0

    End Function
    ''' <summary>
    ''' Counts every bracket, including any inside quoted SQL strings.
    ''' </summary>
    Private Function f_NetBrackets(ByVal s_String As String) As Integer

        ' Returns zero if the number of "(" characters in s_String balances with the number of ")" characters
        ' If there are more closing brackets, returns a negative number
        ' If there are more opening brackets, returns a positive number

        Dim i_NetBrackets As Integer = 0

        For Each c_Char As Char In s_String.ToCharArray
            Select Case c_Char
                Case "("c
                    i_NetBrackets += 1
                Case ")"c
                    i_NetBrackets -= 1
                    ' Stops at the first point where closers outnumber openers, so ")(" returns -1
                    ' rather than 0.
                    If i_NetBrackets < 0 Then Exit For
                Case Else
                    ' do nothing
            End Select
        Next c_Char

        Return i_NetBrackets

    End Function
    ''' <summary>
    ''' Closing still passes through FormClosing, which may ask about unsaved changes.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Prompts only when f_HasUnsavedChanges reports changes. A Yes answer with a valid query
    ''' closes with OK, while an invalid query cancels the close and lists the errors. No closes
    ''' with Cancel, and any other answer cancels the close.
    ''' </summary>
    Private Sub frmQueryEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim o_Choice As MsgBoxResult
        Dim s_ErrorLog As List(Of String)

        If f_HasUnsavedChanges() Then
            o_Choice = MsgBox("Save changes to query?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore, My.Resources.T_AppNameShort)

            Select Case o_Choice
                Case MsgBoxResult.Yes
                    s_ErrorLog = New List(Of String)
                    If f_QueryIsValid(s_ErrorLog) Then
                        Me.DialogResult = DialogResult.OK
                    Else
                        e.Cancel = True
                        MsgBox(Join(s_ErrorLog.ToArray, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.T_AppNameShort)
                    End If
                Case MsgBoxResult.No
                    Me.DialogResult = DialogResult.Cancel
                Case Else
                    e.Cancel = True
            End Select
        End If

    End Sub
    ''' <summary>
    ''' An explicit True or False in b__HasUnsavedChanges overrides the comparison. Under
    ''' UseDefault, any control that differs from its baseline counts; for example, a title set to
    ''' "A" through TitleText and then typed as "B" returns True.
    ''' </summary>
    Private Function f_HasUnsavedChanges() As Boolean

        Select Case b__HasUnsavedChanges
            Case TriState.True
                Return True
            Case TriState.False
                Return False
            Case Else
                Return (Not txtTitle.Text = s__TitleText) Or _
                (Not txtDescription.Text = s__DescriptionText) Or _
                (Not chkActive.Checked = b__ActiveFlag) Or _
                (Not txtSelect.Text = s__SelectText) Or _
                (Not txtWhere.Text = s__WhereText) Or _
                (Not txtOrderby.Text = s__OrderbyText) Or _
                (Not txtAdvSQL.Text = s__AdvSQLText)
        End Select

    End Function

End Class
