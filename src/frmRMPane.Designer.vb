<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRMPane
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRMPane))
        Me.tipActive = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipUpdate = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipAuto = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipConfigure = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipAbout = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipCopy = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipChkActive = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipShowAllTasks = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabControl = New System.Windows.Forms.TabControl
        Me.tabpageActivityEditor = New System.Windows.Forms.TabPage
        Me.pnlEdit = New System.Windows.Forms.Panel
        Me.lblDueDateNotice = New System.Windows.Forms.Label
        Me.cboDueDateNotice = New System.Windows.Forms.ComboBox
        Me.lblAreasDictionary = New System.Windows.Forms.Label
        Me.lblContextsDictionary = New System.Windows.Forms.Label
        Me.lblResourcesDictionary = New System.Windows.Forms.Label
        Me.lblDeadline = New System.Windows.Forms.Label
        Me.cboDeadline = New System.Windows.Forms.ComboBox
        Me.lblBlocking = New System.Windows.Forms.Label
        Me.cboBlocking = New System.Windows.Forms.ComboBox
        Me.numRTPeriod = New System.Windows.Forms.NumericUpDown
        Me.cboRTInterval = New System.Windows.Forms.ComboBox
        Me.lblRecurring = New System.Windows.Forms.Label
        Me.btnRemoveArea = New System.Windows.Forms.Button
        Me.btnAddArea = New System.Windows.Forms.Button
        Me.cboAreas = New System.Windows.Forms.ComboBox
        Me.lblAreas = New System.Windows.Forms.Label
        Me.txtAreas = New System.Windows.Forms.TextBox
        Me.btnRemoveContext = New System.Windows.Forms.Button
        Me.btnAddContext = New System.Windows.Forms.Button
        Me.cboContexts = New System.Windows.Forms.ComboBox
        Me.lblContexts = New System.Windows.Forms.Label
        Me.txtContexts = New System.Windows.Forms.TextBox
        Me.btnRemoveResource = New System.Windows.Forms.Button
        Me.btnAddResource = New System.Windows.Forms.Button
        Me.cboResources = New System.Windows.Forms.ComboBox
        Me.lblResources = New System.Windows.Forms.Label
        Me.txtResources = New System.Windows.Forms.TextBox
        Me.lblDueDate = New System.Windows.Forms.Label
        Me.dtpDueDate = New System.Windows.Forms.DateTimePicker
        Me.lblStartDate = New System.Windows.Forms.Label
        Me.dtpStartDate = New System.Windows.Forms.DateTimePicker
        Me.lblCommitted = New System.Windows.Forms.Label
        Me.cboCommitted = New System.Windows.Forms.ComboBox
        Me.lblVCOType = New System.Windows.Forms.Label
        Me.cboVCOType = New System.Windows.Forms.ComboBox
        Me.lblPercent = New System.Windows.Forms.Label
        Me.cboPercent = New System.Windows.Forms.ComboBox
        Me.lblPriority = New System.Windows.Forms.Label
        Me.cboPriority = New System.Windows.Forms.ComboBox
        Me.tabpageDashboard = New System.Windows.Forms.TabPage
        Me.lblTreeview = New System.Windows.Forms.Label
        Me.treeviewDash = New System.Windows.Forms.TreeView
        Me.tsMain = New System.Windows.Forms.ToolStrip
        Me.btnClose = New System.Windows.Forms.ToolStripButton
        Me.btnFinish = New System.Windows.Forms.ToolStripButton
        Me.btnCancel = New System.Windows.Forms.ToolStripButton
        Me.btnAdd = New System.Windows.Forms.ToolStripButton
        Me.btnInsert = New System.Windows.Forms.ToolStripButton
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton
        Me.btnClear = New System.Windows.Forms.ToolStripButton
        Me.tabControl.SuspendLayout()
        Me.tabpageActivityEditor.SuspendLayout()
        Me.pnlEdit.SuspendLayout()
        CType(Me.numRTPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabpageDashboard.SuspendLayout()
        Me.tsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabControl
        '
        Me.tabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabControl.Controls.Add(Me.tabpageActivityEditor)
        Me.tabControl.Controls.Add(Me.tabpageDashboard)
        Me.tabControl.Location = New System.Drawing.Point(0, 28)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(283, 545)
        Me.tabControl.TabIndex = 0
        '
        'tabpageActivityEditor
        '
        Me.tabpageActivityEditor.Controls.Add(Me.pnlEdit)
        Me.tabpageActivityEditor.Location = New System.Drawing.Point(4, 22)
        Me.tabpageActivityEditor.Name = "tabpageActivityEditor"
        Me.tabpageActivityEditor.Padding = New System.Windows.Forms.Padding(3)
        Me.tabpageActivityEditor.Size = New System.Drawing.Size(275, 519)
        Me.tabpageActivityEditor.TabIndex = 0
        Me.tabpageActivityEditor.Text = "Edit Activity"
        Me.tabpageActivityEditor.UseVisualStyleBackColor = True
        '
        'pnlEdit
        '
        Me.pnlEdit.AutoScroll = True
        Me.pnlEdit.Controls.Add(Me.lblDueDateNotice)
        Me.pnlEdit.Controls.Add(Me.cboDueDateNotice)
        Me.pnlEdit.Controls.Add(Me.lblAreasDictionary)
        Me.pnlEdit.Controls.Add(Me.lblContextsDictionary)
        Me.pnlEdit.Controls.Add(Me.lblResourcesDictionary)
        Me.pnlEdit.Controls.Add(Me.lblDeadline)
        Me.pnlEdit.Controls.Add(Me.cboDeadline)
        Me.pnlEdit.Controls.Add(Me.lblBlocking)
        Me.pnlEdit.Controls.Add(Me.cboBlocking)
        Me.pnlEdit.Controls.Add(Me.numRTPeriod)
        Me.pnlEdit.Controls.Add(Me.cboRTInterval)
        Me.pnlEdit.Controls.Add(Me.lblRecurring)
        Me.pnlEdit.Controls.Add(Me.btnRemoveArea)
        Me.pnlEdit.Controls.Add(Me.btnAddArea)
        Me.pnlEdit.Controls.Add(Me.cboAreas)
        Me.pnlEdit.Controls.Add(Me.lblAreas)
        Me.pnlEdit.Controls.Add(Me.txtAreas)
        Me.pnlEdit.Controls.Add(Me.btnRemoveContext)
        Me.pnlEdit.Controls.Add(Me.btnAddContext)
        Me.pnlEdit.Controls.Add(Me.cboContexts)
        Me.pnlEdit.Controls.Add(Me.lblContexts)
        Me.pnlEdit.Controls.Add(Me.txtContexts)
        Me.pnlEdit.Controls.Add(Me.btnRemoveResource)
        Me.pnlEdit.Controls.Add(Me.btnAddResource)
        Me.pnlEdit.Controls.Add(Me.cboResources)
        Me.pnlEdit.Controls.Add(Me.lblResources)
        Me.pnlEdit.Controls.Add(Me.txtResources)
        Me.pnlEdit.Controls.Add(Me.lblDueDate)
        Me.pnlEdit.Controls.Add(Me.dtpDueDate)
        Me.pnlEdit.Controls.Add(Me.lblStartDate)
        Me.pnlEdit.Controls.Add(Me.dtpStartDate)
        Me.pnlEdit.Controls.Add(Me.lblCommitted)
        Me.pnlEdit.Controls.Add(Me.cboCommitted)
        Me.pnlEdit.Controls.Add(Me.lblVCOType)
        Me.pnlEdit.Controls.Add(Me.cboVCOType)
        Me.pnlEdit.Controls.Add(Me.lblPercent)
        Me.pnlEdit.Controls.Add(Me.cboPercent)
        Me.pnlEdit.Controls.Add(Me.lblPriority)
        Me.pnlEdit.Controls.Add(Me.cboPriority)
        Me.pnlEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEdit.Location = New System.Drawing.Point(3, 3)
        Me.pnlEdit.Margin = New System.Windows.Forms.Padding(0)
        Me.pnlEdit.Name = "pnlEdit"
        Me.pnlEdit.Size = New System.Drawing.Size(269, 513)
        Me.pnlEdit.TabIndex = 0
        '
        'lblDueDateNotice
        '
        Me.lblDueDateNotice.AutoSize = True
        Me.lblDueDateNotice.Location = New System.Drawing.Point(8, 215)
        Me.lblDueDateNotice.Name = "lblDueDateNotice"
        Me.lblDueDateNotice.Size = New System.Drawing.Size(49, 13)
        Me.lblDueDateNotice.TabIndex = 224
        Me.lblDueDateNotice.Text = "Set start:"
        '
        'cboDueDateNotice
        '
        Me.cboDueDateNotice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDueDateNotice.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboDueDateNotice.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboDueDateNotice.FormattingEnabled = True
        Me.cboDueDateNotice.Location = New System.Drawing.Point(81, 212)
        Me.cboDueDateNotice.Name = "cboDueDateNotice"
        Me.cboDueDateNotice.Size = New System.Drawing.Size(180, 21)
        Me.cboDueDateNotice.TabIndex = 101
        '
        'lblAreasDictionary
        '
        Me.lblAreasDictionary.AutoSize = True
        Me.lblAreasDictionary.Location = New System.Drawing.Point(8, 482)
        Me.lblAreasDictionary.Name = "lblAreasDictionary"
        Me.lblAreasDictionary.Size = New System.Drawing.Size(57, 13)
        Me.lblAreasDictionary.TabIndex = 124
        Me.lblAreasDictionary.Text = "Dictionary:"
        '
        'lblContextsDictionary
        '
        Me.lblContextsDictionary.AutoSize = True
        Me.lblContextsDictionary.Location = New System.Drawing.Point(8, 425)
        Me.lblContextsDictionary.Name = "lblContextsDictionary"
        Me.lblContextsDictionary.Size = New System.Drawing.Size(57, 13)
        Me.lblContextsDictionary.TabIndex = 123
        Me.lblContextsDictionary.Text = "Dictionary:"
        '
        'lblResourcesDictionary
        '
        Me.lblResourcesDictionary.AutoSize = True
        Me.lblResourcesDictionary.Location = New System.Drawing.Point(8, 367)
        Me.lblResourcesDictionary.Name = "lblResourcesDictionary"
        Me.lblResourcesDictionary.Size = New System.Drawing.Size(57, 13)
        Me.lblResourcesDictionary.TabIndex = 122
        Me.lblResourcesDictionary.Text = "Dictionary:"
        '
        'lblDeadline
        '
        Me.lblDeadline.AutoSize = True
        Me.lblDeadline.Location = New System.Drawing.Point(0, 307)
        Me.lblDeadline.Name = "lblDeadline"
        Me.lblDeadline.Size = New System.Drawing.Size(52, 13)
        Me.lblDeadline.TabIndex = 121
        Me.lblDeadline.Text = "Deadline:"
        '
        'cboDeadline
        '
        Me.cboDeadline.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDeadline.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDeadline.FormattingEnabled = True
        Me.cboDeadline.ItemHeight = 13
        Me.cboDeadline.Location = New System.Drawing.Point(81, 304)
        Me.cboDeadline.Margin = New System.Windows.Forms.Padding(1)
        Me.cboDeadline.MaxDropDownItems = 9
        Me.cboDeadline.Name = "cboDeadline"
        Me.cboDeadline.Size = New System.Drawing.Size(180, 21)
        Me.cboDeadline.TabIndex = 153
        '
        'lblBlocking
        '
        Me.lblBlocking.AutoSize = True
        Me.lblBlocking.Location = New System.Drawing.Point(0, 19)
        Me.lblBlocking.Name = "lblBlocking"
        Me.lblBlocking.Size = New System.Drawing.Size(54, 13)
        Me.lblBlocking.TabIndex = 119
        Me.lblBlocking.Text = "Excluded:"
        '
        'cboBlocking
        '
        Me.cboBlocking.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBlocking.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBlocking.FormattingEnabled = True
        Me.cboBlocking.ItemHeight = 13
        Me.cboBlocking.Location = New System.Drawing.Point(80, 16)
        Me.cboBlocking.Margin = New System.Windows.Forms.Padding(1)
        Me.cboBlocking.MaxDropDownItems = 9
        Me.cboBlocking.Name = "cboBlocking"
        Me.cboBlocking.Size = New System.Drawing.Size(180, 21)
        Me.cboBlocking.TabIndex = 10
        '
        'numRTPeriod
        '
        Me.numRTPeriod.Location = New System.Drawing.Point(80, 277)
        Me.numRTPeriod.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.numRTPeriod.Name = "numRTPeriod"
        Me.numRTPeriod.Size = New System.Drawing.Size(40, 20)
        Me.numRTPeriod.TabIndex = 151
        Me.numRTPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cboRTInterval
        '
        Me.cboRTInterval.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboRTInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRTInterval.ItemHeight = 13
        Me.cboRTInterval.Location = New System.Drawing.Point(122, 276)
        Me.cboRTInterval.Margin = New System.Windows.Forms.Padding(1)
        Me.cboRTInterval.Name = "cboRTInterval"
        Me.cboRTInterval.Size = New System.Drawing.Size(139, 21)
        Me.cboRTInterval.TabIndex = 152
        '
        'lblRecurring
        '
        Me.lblRecurring.AutoSize = True
        Me.lblRecurring.Location = New System.Drawing.Point(0, 279)
        Me.lblRecurring.Name = "lblRecurring"
        Me.lblRecurring.Size = New System.Drawing.Size(45, 13)
        Me.lblRecurring.TabIndex = 114
        Me.lblRecurring.Text = "Repeat:"
        '
        'btnRemoveArea
        '
        Me.btnRemoveArea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveArea.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRemoveArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveArea.Image = CType(resources.GetObject("btnRemoveArea.Image"), System.Drawing.Image)
        Me.btnRemoveArea.Location = New System.Drawing.Point(240, 479)
        Me.btnRemoveArea.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRemoveArea.Name = "btnRemoveArea"
        Me.btnRemoveArea.Size = New System.Drawing.Size(21, 21)
        Me.btnRemoveArea.TabIndex = 223
        Me.btnRemoveArea.UseVisualStyleBackColor = True
        '
        'btnAddArea
        '
        Me.btnAddArea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddArea.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnAddArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddArea.Image = CType(resources.GetObject("btnAddArea.Image"), System.Drawing.Image)
        Me.btnAddArea.Location = New System.Drawing.Point(219, 479)
        Me.btnAddArea.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAddArea.Name = "btnAddArea"
        Me.btnAddArea.Size = New System.Drawing.Size(21, 21)
        Me.btnAddArea.TabIndex = 222
        Me.btnAddArea.UseVisualStyleBackColor = True
        '
        'cboAreas
        '
        Me.cboAreas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAreas.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboAreas.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboAreas.FormattingEnabled = True
        Me.cboAreas.Location = New System.Drawing.Point(80, 479)
        Me.cboAreas.Name = "cboAreas"
        Me.cboAreas.Size = New System.Drawing.Size(137, 21)
        Me.cboAreas.Sorted = True
        Me.cboAreas.TabIndex = 221
        '
        'lblAreas
        '
        Me.lblAreas.AutoSize = True
        Me.lblAreas.Location = New System.Drawing.Point(0, 462)
        Me.lblAreas.Name = "lblAreas"
        Me.lblAreas.Size = New System.Drawing.Size(37, 13)
        Me.lblAreas.TabIndex = 30
        Me.lblAreas.Text = "Areas:"
        '
        'txtAreas
        '
        Me.txtAreas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAreas.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtAreas.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtAreas.Location = New System.Drawing.Point(80, 459)
        Me.txtAreas.Name = "txtAreas"
        Me.txtAreas.Size = New System.Drawing.Size(180, 20)
        Me.txtAreas.TabIndex = 220
        '
        'btnRemoveContext
        '
        Me.btnRemoveContext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveContext.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRemoveContext.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveContext.Image = CType(resources.GetObject("btnRemoveContext.Image"), System.Drawing.Image)
        Me.btnRemoveContext.Location = New System.Drawing.Point(240, 422)
        Me.btnRemoveContext.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRemoveContext.Name = "btnRemoveContext"
        Me.btnRemoveContext.Size = New System.Drawing.Size(21, 21)
        Me.btnRemoveContext.TabIndex = 213
        Me.btnRemoveContext.UseVisualStyleBackColor = True
        '
        'btnAddContext
        '
        Me.btnAddContext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddContext.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnAddContext.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddContext.Image = CType(resources.GetObject("btnAddContext.Image"), System.Drawing.Image)
        Me.btnAddContext.Location = New System.Drawing.Point(219, 422)
        Me.btnAddContext.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAddContext.Name = "btnAddContext"
        Me.btnAddContext.Size = New System.Drawing.Size(21, 21)
        Me.btnAddContext.TabIndex = 212
        Me.btnAddContext.UseVisualStyleBackColor = True
        '
        'cboContexts
        '
        Me.cboContexts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboContexts.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboContexts.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboContexts.FormattingEnabled = True
        Me.cboContexts.Location = New System.Drawing.Point(80, 422)
        Me.cboContexts.Name = "cboContexts"
        Me.cboContexts.Size = New System.Drawing.Size(137, 21)
        Me.cboContexts.Sorted = True
        Me.cboContexts.TabIndex = 211
        '
        'lblContexts
        '
        Me.lblContexts.AutoSize = True
        Me.lblContexts.Location = New System.Drawing.Point(0, 405)
        Me.lblContexts.Name = "lblContexts"
        Me.lblContexts.Size = New System.Drawing.Size(51, 13)
        Me.lblContexts.TabIndex = 25
        Me.lblContexts.Text = "Contexts:"
        '
        'txtContexts
        '
        Me.txtContexts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtContexts.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtContexts.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtContexts.Location = New System.Drawing.Point(80, 402)
        Me.txtContexts.Name = "txtContexts"
        Me.txtContexts.Size = New System.Drawing.Size(180, 20)
        Me.txtContexts.TabIndex = 210
        '
        'btnRemoveResource
        '
        Me.btnRemoveResource.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveResource.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRemoveResource.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveResource.Image = CType(resources.GetObject("btnRemoveResource.Image"), System.Drawing.Image)
        Me.btnRemoveResource.Location = New System.Drawing.Point(240, 364)
        Me.btnRemoveResource.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRemoveResource.Name = "btnRemoveResource"
        Me.btnRemoveResource.Size = New System.Drawing.Size(21, 21)
        Me.btnRemoveResource.TabIndex = 203
        Me.btnRemoveResource.UseVisualStyleBackColor = True
        '
        'btnAddResource
        '
        Me.btnAddResource.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddResource.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnAddResource.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddResource.Image = CType(resources.GetObject("btnAddResource.Image"), System.Drawing.Image)
        Me.btnAddResource.Location = New System.Drawing.Point(219, 364)
        Me.btnAddResource.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAddResource.Name = "btnAddResource"
        Me.btnAddResource.Size = New System.Drawing.Size(21, 21)
        Me.btnAddResource.TabIndex = 202
        Me.btnAddResource.UseVisualStyleBackColor = True
        '
        'cboResources
        '
        Me.cboResources.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboResources.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboResources.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboResources.FormattingEnabled = True
        Me.cboResources.Location = New System.Drawing.Point(80, 364)
        Me.cboResources.Name = "cboResources"
        Me.cboResources.Size = New System.Drawing.Size(137, 21)
        Me.cboResources.Sorted = True
        Me.cboResources.TabIndex = 201
        '
        'lblResources
        '
        Me.lblResources.AutoSize = True
        Me.lblResources.Location = New System.Drawing.Point(0, 347)
        Me.lblResources.Name = "lblResources"
        Me.lblResources.Size = New System.Drawing.Size(61, 13)
        Me.lblResources.TabIndex = 20
        Me.lblResources.Text = "Resources:"
        '
        'txtResources
        '
        Me.txtResources.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResources.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtResources.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtResources.Location = New System.Drawing.Point(80, 344)
        Me.txtResources.Name = "txtResources"
        Me.txtResources.Size = New System.Drawing.Size(180, 20)
        Me.txtResources.TabIndex = 200
        '
        'lblDueDate
        '
        Me.lblDueDate.AutoSize = True
        Me.lblDueDate.Location = New System.Drawing.Point(0, 256)
        Me.lblDueDate.Name = "lblDueDate"
        Me.lblDueDate.Size = New System.Drawing.Size(54, 13)
        Me.lblDueDate.TabIndex = 14
        Me.lblDueDate.Text = "Due date:"
        '
        'dtpDueDate
        '
        Me.dtpDueDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpDueDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDueDate.Location = New System.Drawing.Point(81, 252)
        Me.dtpDueDate.Name = "dtpDueDate"
        Me.dtpDueDate.ShowCheckBox = True
        Me.dtpDueDate.Size = New System.Drawing.Size(180, 20)
        Me.dtpDueDate.TabIndex = 150
        '
        'lblStartDate
        '
        Me.lblStartDate.AutoSize = True
        Me.lblStartDate.Location = New System.Drawing.Point(0, 196)
        Me.lblStartDate.Name = "lblStartDate"
        Me.lblStartDate.Size = New System.Drawing.Size(56, 13)
        Me.lblStartDate.TabIndex = 10
        Me.lblStartDate.Text = "Start date:"
        '
        'dtpStartDate
        '
        Me.dtpStartDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpStartDate.Location = New System.Drawing.Point(81, 192)
        Me.dtpStartDate.Name = "dtpStartDate"
        Me.dtpStartDate.ShowCheckBox = True
        Me.dtpStartDate.Size = New System.Drawing.Size(180, 20)
        Me.dtpStartDate.TabIndex = 100
        '
        'lblCommitted
        '
        Me.lblCommitted.AutoSize = True
        Me.lblCommitted.Location = New System.Drawing.Point(0, 83)
        Me.lblCommitted.Name = "lblCommitted"
        Me.lblCommitted.Size = New System.Drawing.Size(59, 13)
        Me.lblCommitted.TabIndex = 7
        Me.lblCommitted.Text = "Committed:"
        '
        'cboCommitted
        '
        Me.cboCommitted.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboCommitted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCommitted.FormattingEnabled = True
        Me.cboCommitted.ItemHeight = 13
        Me.cboCommitted.Location = New System.Drawing.Point(80, 80)
        Me.cboCommitted.Margin = New System.Windows.Forms.Padding(1)
        Me.cboCommitted.MaxDropDownItems = 9
        Me.cboCommitted.Name = "cboCommitted"
        Me.cboCommitted.Size = New System.Drawing.Size(180, 21)
        Me.cboCommitted.TabIndex = 30
        '
        'lblVCOType
        '
        Me.lblVCOType.AutoSize = True
        Me.lblVCOType.Location = New System.Drawing.Point(0, 51)
        Me.lblVCOType.Name = "lblVCOType"
        Me.lblVCOType.Size = New System.Drawing.Size(34, 13)
        Me.lblVCOType.TabIndex = 5
        Me.lblVCOType.Text = "Type:"
        '
        'cboVCOType
        '
        Me.cboVCOType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboVCOType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVCOType.FormattingEnabled = True
        Me.cboVCOType.ItemHeight = 13
        Me.cboVCOType.Location = New System.Drawing.Point(80, 48)
        Me.cboVCOType.Margin = New System.Windows.Forms.Padding(1)
        Me.cboVCOType.MaxDropDownItems = 9
        Me.cboVCOType.Name = "cboVCOType"
        Me.cboVCOType.Size = New System.Drawing.Size(180, 21)
        Me.cboVCOType.TabIndex = 20
        '
        'lblPercent
        '
        Me.lblPercent.AutoSize = True
        Me.lblPercent.Location = New System.Drawing.Point(0, 147)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(51, 13)
        Me.lblPercent.TabIndex = 3
        Me.lblPercent.Text = "Progress:"
        '
        'cboPercent
        '
        Me.cboPercent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPercent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPercent.FormattingEnabled = True
        Me.cboPercent.ItemHeight = 13
        Me.cboPercent.Location = New System.Drawing.Point(80, 144)
        Me.cboPercent.Margin = New System.Windows.Forms.Padding(1)
        Me.cboPercent.MaxDropDownItems = 9
        Me.cboPercent.Name = "cboPercent"
        Me.cboPercent.Size = New System.Drawing.Size(180, 21)
        Me.cboPercent.TabIndex = 50
        '
        'lblPriority
        '
        Me.lblPriority.AutoSize = True
        Me.lblPriority.Location = New System.Drawing.Point(0, 115)
        Me.lblPriority.Name = "lblPriority"
        Me.lblPriority.Size = New System.Drawing.Size(41, 13)
        Me.lblPriority.TabIndex = 1
        Me.lblPriority.Text = "Priority:"
        '
        'cboPriority
        '
        Me.cboPriority.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPriority.FormattingEnabled = True
        Me.cboPriority.ItemHeight = 13
        Me.cboPriority.Location = New System.Drawing.Point(80, 112)
        Me.cboPriority.Margin = New System.Windows.Forms.Padding(1)
        Me.cboPriority.MaxDropDownItems = 9
        Me.cboPriority.Name = "cboPriority"
        Me.cboPriority.Size = New System.Drawing.Size(180, 21)
        Me.cboPriority.TabIndex = 40
        '
        'tabpageDashboard
        '
        Me.tabpageDashboard.Controls.Add(Me.lblTreeview)
        Me.tabpageDashboard.Controls.Add(Me.treeviewDash)
        Me.tabpageDashboard.Location = New System.Drawing.Point(4, 22)
        Me.tabpageDashboard.Name = "tabpageDashboard"
        Me.tabpageDashboard.Size = New System.Drawing.Size(275, 519)
        Me.tabpageDashboard.TabIndex = 1
        Me.tabpageDashboard.Text = "Dashboard"
        Me.tabpageDashboard.UseVisualStyleBackColor = True
        '
        'lblTreeview
        '
        Me.lblTreeview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTreeview.BackColor = System.Drawing.Color.Gainsboro
        Me.lblTreeview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTreeview.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTreeview.Location = New System.Drawing.Point(3, 5)
        Me.lblTreeview.Name = "lblTreeview"
        Me.lblTreeview.Size = New System.Drawing.Size(269, 21)
        Me.lblTreeview.TabIndex = 1
        Me.lblTreeview.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'treeviewDash
        '
        Me.treeviewDash.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeviewDash.Location = New System.Drawing.Point(0, 31)
        Me.treeviewDash.Name = "treeviewDash"
        Me.treeviewDash.Size = New System.Drawing.Size(275, 488)
        Me.treeviewDash.TabIndex = 0
        '
        'tsMain
        '
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnClose, Me.btnFinish, Me.btnCancel, Me.btnAdd, Me.btnInsert, Me.btnRefresh, Me.btnClear})
        Me.tsMain.Location = New System.Drawing.Point(0, 0)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Size = New System.Drawing.Size(283, 25)
        Me.tsMain.TabIndex = 1
        Me.tsMain.Text = "ToolStrip1"
        '
        'btnClose
        '
        Me.btnClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(23, 22)
        Me.btnClose.ToolTipText = "Close ResultsManager task pane"
        '
        'btnFinish
        '
        Me.btnFinish.Image = CType(resources.GetObject("btnFinish.Image"), System.Drawing.Image)
        Me.btnFinish.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(54, 22)
        Me.btnFinish.Text = "Finish"
        Me.btnFinish.ToolTipText = "Set percent complete to 100%"
        '
        'btnCancel
        '
        Me.btnCancel.Image = CType(resources.GetObject("btnCancel.Image"), System.Drawing.Image)
        Me.btnCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(52, 22)
        Me.btnCancel.Text = "Clear"
        Me.btnCancel.ToolTipText = "Cancel this activity and remove the percent-complete setting"
        '
        'btnAdd
        '
        Me.btnAdd.Image = CType(resources.GetObject("btnAdd.Image"), System.Drawing.Image)
        Me.btnAdd.ImageTransparentColor = System.Drawing.Color.Lime
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(46, 22)
        Me.btnAdd.Text = "Add"
        Me.btnAdd.ToolTipText = "Add another activity as a sibling of the selected one"
        '
        'btnInsert
        '
        Me.btnInsert.Image = CType(resources.GetObject("btnInsert.Image"), System.Drawing.Image)
        Me.btnInsert.ImageTransparentColor = System.Drawing.Color.Lime
        Me.btnInsert.Name = "btnInsert"
        Me.btnInsert.Size = New System.Drawing.Size(56, 22)
        Me.btnInsert.Text = "Insert"
        Me.btnInsert.ToolTipText = "Insert another activity as a predecessor of the selected one"
        '
        'btnRefresh
        '
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(65, 20)
        Me.btnRefresh.Text = "Refresh"
        '
        'btnClear
        '
        Me.btnClear.Image = CType(resources.GetObject("btnClear.Image"), System.Drawing.Image)
        Me.btnClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(52, 20)
        Me.btnClear.Text = "Clear"
        '
        'frmRMPane
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(283, 573)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.tabControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRMPane"
        Me.ShowInTaskbar = False
        Me.Text = "frmHotList"
        Me.tabControl.ResumeLayout(False)
        Me.tabpageActivityEditor.ResumeLayout(False)
        Me.pnlEdit.ResumeLayout(False)
        Me.pnlEdit.PerformLayout()
        CType(Me.numRTPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabpageDashboard.ResumeLayout(False)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tipActive As System.Windows.Forms.ToolTip
    Friend WithEvents tipUpdate As System.Windows.Forms.ToolTip
    Friend WithEvents tipAuto As System.Windows.Forms.ToolTip
    Friend WithEvents tipConfigure As System.Windows.Forms.ToolTip
    Friend WithEvents tipAbout As System.Windows.Forms.ToolTip
    Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents tipCopy As System.Windows.Forms.ToolTip
    Friend WithEvents tipChkActive As System.Windows.Forms.ToolTip
    Friend WithEvents tipShowAllTasks As System.Windows.Forms.ToolTip
    Friend WithEvents tabControl As System.Windows.Forms.TabControl
    Friend WithEvents tabpageActivityEditor As System.Windows.Forms.TabPage
    Friend WithEvents pnlEdit As System.Windows.Forms.Panel
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents cboPriority As System.Windows.Forms.ComboBox
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents cboPercent As System.Windows.Forms.ComboBox
    Friend WithEvents lblVCOType As System.Windows.Forms.Label
    Friend WithEvents cboVCOType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCommitted As System.Windows.Forms.Label
    Friend WithEvents cboCommitted As System.Windows.Forms.ComboBox
    Friend WithEvents lblStartDate As System.Windows.Forms.Label
    Friend WithEvents dtpStartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDueDate As System.Windows.Forms.Label
    Friend WithEvents dtpDueDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents btnClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAdd As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnInsert As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFinish As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblResources As System.Windows.Forms.Label
    Friend WithEvents txtResources As System.Windows.Forms.TextBox
    Friend WithEvents btnAddResource As System.Windows.Forms.Button
    Friend WithEvents cboResources As System.Windows.Forms.ComboBox
    Friend WithEvents btnRemoveResource As System.Windows.Forms.Button
    Friend WithEvents btnRemoveContext As System.Windows.Forms.Button
    Friend WithEvents btnAddContext As System.Windows.Forms.Button
    Friend WithEvents cboContexts As System.Windows.Forms.ComboBox
    Friend WithEvents lblContexts As System.Windows.Forms.Label
    Friend WithEvents txtContexts As System.Windows.Forms.TextBox
    Friend WithEvents btnRemoveArea As System.Windows.Forms.Button
    Friend WithEvents btnAddArea As System.Windows.Forms.Button
    Friend WithEvents cboAreas As System.Windows.Forms.ComboBox
    Friend WithEvents lblAreas As System.Windows.Forms.Label
    Friend WithEvents txtAreas As System.Windows.Forms.TextBox
    Friend WithEvents tabpageDashboard As System.Windows.Forms.TabPage
    Friend WithEvents treeviewDash As System.Windows.Forms.TreeView
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnClear As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblTreeview As System.Windows.Forms.Label
    Friend WithEvents cboRTInterval As System.Windows.Forms.ComboBox
    Friend WithEvents lblRecurring As System.Windows.Forms.Label
    Friend WithEvents numRTPeriod As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBlocking As System.Windows.Forms.Label
    Friend WithEvents cboBlocking As System.Windows.Forms.ComboBox
    Friend WithEvents lblDeadline As System.Windows.Forms.Label
    Friend WithEvents cboDeadline As System.Windows.Forms.ComboBox
    Friend WithEvents lblAreasDictionary As System.Windows.Forms.Label
    Friend WithEvents lblContextsDictionary As System.Windows.Forms.Label
    Friend WithEvents lblResourcesDictionary As System.Windows.Forms.Label
    Friend WithEvents cboDueDateNotice As System.Windows.Forms.ComboBox
    Friend WithEvents lblDueDateNotice As System.Windows.Forms.Label
End Class
