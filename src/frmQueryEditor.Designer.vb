<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQueryEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmQueryEditor))
        Me.txtWhere = New System.Windows.Forms.TextBox
        Me.txtOrderby = New System.Windows.Forms.TextBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cboOrderby = New System.Windows.Forms.ComboBox
        Me.cboWhere = New System.Windows.Forms.ComboBox
        Me.txtSelect = New System.Windows.Forms.TextBox
        Me.grpSelect = New System.Windows.Forms.GroupBox
        Me.btnSelect = New System.Windows.Forms.Button
        Me.cboSelect = New System.Windows.Forms.ComboBox
        Me.btnWhere = New System.Windows.Forms.Button
        Me.grpWhere = New System.Windows.Forms.GroupBox
        Me.grpOrderby = New System.Windows.Forms.GroupBox
        Me.btnOrderby = New System.Windows.Forms.Button
        Me.chkSubheading = New System.Windows.Forms.CheckBox
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.tabQuery = New System.Windows.Forms.TabControl
        Me.tabStandard = New System.Windows.Forms.TabPage
        Me.tabAdvanced = New System.Windows.Forms.TabPage
        Me.txtAdvSQL = New System.Windows.Forms.TextBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.chkActive = New System.Windows.Forms.CheckBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tsBtnCopy = New System.Windows.Forms.ToolStripButton
        Me.tsBtnPaste = New System.Windows.Forms.ToolStripButton
        Me.tsBtnClear = New System.Windows.Forms.ToolStripButton
        Me.tsBtnTest = New System.Windows.Forms.ToolStripButton
        Me.grpSelect.SuspendLayout()
        Me.grpWhere.SuspendLayout()
        Me.grpOrderby.SuspendLayout()
        Me.tabQuery.SuspendLayout()
        Me.tabStandard.SuspendLayout()
        Me.tabAdvanced.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtWhere
        '
        Me.txtWhere.AcceptsReturn = True
        Me.txtWhere.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWhere.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWhere.Location = New System.Drawing.Point(5, 19)
        Me.txtWhere.Multiline = True
        Me.txtWhere.Name = "txtWhere"
        Me.txtWhere.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtWhere.Size = New System.Drawing.Size(460, 62)
        Me.txtWhere.TabIndex = 20
        '
        'txtOrderby
        '
        Me.txtOrderby.AcceptsReturn = True
        Me.txtOrderby.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOrderby.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOrderby.Location = New System.Drawing.Point(6, 14)
        Me.txtOrderby.Multiline = True
        Me.txtOrderby.Name = "txtOrderby"
        Me.txtOrderby.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtOrderby.Size = New System.Drawing.Size(459, 24)
        Me.txtOrderby.TabIndex = 30
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(345, 473)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 102
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(426, 473)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 103
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cboOrderby
        '
        Me.cboOrderby.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboOrderby.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboOrderby.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboOrderby.FormattingEnabled = True
        Me.cboOrderby.Location = New System.Drawing.Point(107, 45)
        Me.cboOrderby.MaxDropDownItems = 10
        Me.cboOrderby.Name = "cboOrderby"
        Me.cboOrderby.Size = New System.Drawing.Size(330, 21)
        Me.cboOrderby.TabIndex = 32
        '
        'cboWhere
        '
        Me.cboWhere.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboWhere.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboWhere.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboWhere.FormattingEnabled = True
        Me.cboWhere.Location = New System.Drawing.Point(107, 87)
        Me.cboWhere.MaxDropDownItems = 10
        Me.cboWhere.Name = "cboWhere"
        Me.cboWhere.Size = New System.Drawing.Size(330, 21)
        Me.cboWhere.TabIndex = 21
        '
        'txtSelect
        '
        Me.txtSelect.AcceptsReturn = True
        Me.txtSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSelect.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSelect.Location = New System.Drawing.Point(6, 19)
        Me.txtSelect.Multiline = True
        Me.txtSelect.Name = "txtSelect"
        Me.txtSelect.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtSelect.Size = New System.Drawing.Size(460, 24)
        Me.txtSelect.TabIndex = 10
        '
        'grpSelect
        '
        Me.grpSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpSelect.Controls.Add(Me.btnSelect)
        Me.grpSelect.Controls.Add(Me.cboSelect)
        Me.grpSelect.Controls.Add(Me.txtSelect)
        Me.grpSelect.Location = New System.Drawing.Point(6, 6)
        Me.grpSelect.Name = "grpSelect"
        Me.grpSelect.Size = New System.Drawing.Size(472, 80)
        Me.grpSelect.TabIndex = 11
        Me.grpSelect.TabStop = False
        Me.grpSelect.Text = "Select..."
        '
        'btnSelect
        '
        Me.btnSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelect.Image = CType(resources.GetObject("btnSelect.Image"), System.Drawing.Image)
        Me.btnSelect.Location = New System.Drawing.Point(443, 49)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(23, 21)
        Me.btnSelect.TabIndex = 12
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'cboSelect
        '
        Me.cboSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSelect.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboSelect.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboSelect.FormattingEnabled = True
        Me.cboSelect.Location = New System.Drawing.Point(107, 49)
        Me.cboSelect.MaxDropDownItems = 10
        Me.cboSelect.Name = "cboSelect"
        Me.cboSelect.Size = New System.Drawing.Size(330, 21)
        Me.cboSelect.TabIndex = 11
        '
        'btnWhere
        '
        Me.btnWhere.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWhere.Image = CType(resources.GetObject("btnWhere.Image"), System.Drawing.Image)
        Me.btnWhere.Location = New System.Drawing.Point(443, 87)
        Me.btnWhere.Name = "btnWhere"
        Me.btnWhere.Size = New System.Drawing.Size(23, 21)
        Me.btnWhere.TabIndex = 22
        Me.btnWhere.UseVisualStyleBackColor = True
        '
        'grpWhere
        '
        Me.grpWhere.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpWhere.Controls.Add(Me.btnWhere)
        Me.grpWhere.Controls.Add(Me.txtWhere)
        Me.grpWhere.Controls.Add(Me.cboWhere)
        Me.grpWhere.Location = New System.Drawing.Point(6, 92)
        Me.grpWhere.Name = "grpWhere"
        Me.grpWhere.Size = New System.Drawing.Size(472, 114)
        Me.grpWhere.TabIndex = 12
        Me.grpWhere.TabStop = False
        Me.grpWhere.Text = "Where..."
        '
        'grpOrderby
        '
        Me.grpOrderby.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpOrderby.Controls.Add(Me.btnOrderby)
        Me.grpOrderby.Controls.Add(Me.chkSubheading)
        Me.grpOrderby.Controls.Add(Me.txtOrderby)
        Me.grpOrderby.Controls.Add(Me.cboOrderby)
        Me.grpOrderby.Location = New System.Drawing.Point(6, 212)
        Me.grpOrderby.Name = "grpOrderby"
        Me.grpOrderby.Size = New System.Drawing.Size(472, 79)
        Me.grpOrderby.TabIndex = 13
        Me.grpOrderby.TabStop = False
        Me.grpOrderby.Text = "Order by..."
        '
        'btnOrderby
        '
        Me.btnOrderby.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOrderby.Image = CType(resources.GetObject("btnOrderby.Image"), System.Drawing.Image)
        Me.btnOrderby.Location = New System.Drawing.Point(443, 45)
        Me.btnOrderby.Name = "btnOrderby"
        Me.btnOrderby.Size = New System.Drawing.Size(23, 21)
        Me.btnOrderby.TabIndex = 33
        Me.btnOrderby.UseVisualStyleBackColor = True
        '
        'chkSubheading
        '
        Me.chkSubheading.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkSubheading.AutoSize = True
        Me.chkSubheading.Location = New System.Drawing.Point(6, 45)
        Me.chkSubheading.Name = "chkSubheading"
        Me.chkSubheading.Size = New System.Drawing.Size(83, 17)
        Me.chkSubheading.TabIndex = 31
        Me.chkSubheading.Text = "Subheading"
        Me.chkSubheading.UseVisualStyleBackColor = True
        '
        'txtDescription
        '
        Me.txtDescription.AcceptsReturn = True
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.Location = New System.Drawing.Point(112, 57)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDescription.Size = New System.Drawing.Size(389, 75)
        Me.txtDescription.TabIndex = 1
        '
        'txtTitle
        '
        Me.txtTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTitle.Location = New System.Drawing.Point(112, 31)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(389, 20)
        Me.txtTitle.TabIndex = 0
        '
        'tabQuery
        '
        Me.tabQuery.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabQuery.Controls.Add(Me.tabStandard)
        Me.tabQuery.Controls.Add(Me.tabAdvanced)
        Me.tabQuery.Location = New System.Drawing.Point(13, 138)
        Me.tabQuery.Name = "tabQuery"
        Me.tabQuery.SelectedIndex = 0
        Me.tabQuery.Size = New System.Drawing.Size(492, 329)
        Me.tabQuery.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabQuery.TabIndex = 3
        '
        'tabStandard
        '
        Me.tabStandard.Controls.Add(Me.grpSelect)
        Me.tabStandard.Controls.Add(Me.grpWhere)
        Me.tabStandard.Controls.Add(Me.grpOrderby)
        Me.tabStandard.Location = New System.Drawing.Point(4, 22)
        Me.tabStandard.Name = "tabStandard"
        Me.tabStandard.Padding = New System.Windows.Forms.Padding(3)
        Me.tabStandard.Size = New System.Drawing.Size(484, 303)
        Me.tabStandard.TabIndex = 0
        Me.tabStandard.Text = "Standard"
        Me.tabStandard.UseVisualStyleBackColor = True
        '
        'tabAdvanced
        '
        Me.tabAdvanced.Controls.Add(Me.txtAdvSQL)
        Me.tabAdvanced.Location = New System.Drawing.Point(4, 22)
        Me.tabAdvanced.Name = "tabAdvanced"
        Me.tabAdvanced.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAdvanced.Size = New System.Drawing.Size(484, 303)
        Me.tabAdvanced.TabIndex = 1
        Me.tabAdvanced.Text = "Advanced"
        Me.tabAdvanced.UseVisualStyleBackColor = True
        '
        'txtAdvSQL
        '
        Me.txtAdvSQL.AcceptsReturn = True
        Me.txtAdvSQL.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtAdvSQL.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAdvSQL.Location = New System.Drawing.Point(3, 3)
        Me.txtAdvSQL.Multiline = True
        Me.txtAdvSQL.Name = "txtAdvSQL"
        Me.txtAdvSQL.Size = New System.Drawing.Size(478, 297)
        Me.txtAdvSQL.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(14, 34)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(27, 13)
        Me.lblTitle.TabIndex = 95
        Me.lblTitle.Text = "Title"
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(14, 57)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(60, 13)
        Me.lblDescription.TabIndex = 96
        Me.lblDescription.Text = "Description"
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.Location = New System.Drawing.Point(17, 73)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(56, 17)
        Me.chkActive.TabIndex = 104
        Me.chkActive.Text = "Active"
        Me.chkActive.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsBtnCopy, Me.tsBtnPaste, Me.tsBtnClear, Me.tsBtnTest})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(517, 25)
        Me.ToolStrip1.TabIndex = 105
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsBtnCopy
        '
        Me.tsBtnCopy.Image = CType(resources.GetObject("tsBtnCopy.Image"), System.Drawing.Image)
        Me.tsBtnCopy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnCopy.Name = "tsBtnCopy"
        Me.tsBtnCopy.Size = New System.Drawing.Size(52, 22)
        Me.tsBtnCopy.Text = "Copy"
        '
        'tsBtnPaste
        '
        Me.tsBtnPaste.Image = CType(resources.GetObject("tsBtnPaste.Image"), System.Drawing.Image)
        Me.tsBtnPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnPaste.Name = "tsBtnPaste"
        Me.tsBtnPaste.Size = New System.Drawing.Size(54, 22)
        Me.tsBtnPaste.Text = "Paste"
        '
        'tsBtnClear
        '
        Me.tsBtnClear.Image = CType(resources.GetObject("tsBtnClear.Image"), System.Drawing.Image)
        Me.tsBtnClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnClear.Name = "tsBtnClear"
        Me.tsBtnClear.Size = New System.Drawing.Size(52, 22)
        Me.tsBtnClear.Text = "Clear"
        '
        'tsBtnTest
        '
        Me.tsBtnTest.Image = CType(resources.GetObject("tsBtnTest.Image"), System.Drawing.Image)
        Me.tsBtnTest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsBtnTest.Name = "tsBtnTest"
        Me.tsBtnTest.Size = New System.Drawing.Size(48, 22)
        Me.tsBtnTest.Text = "Test"
        '
        'frmQueryEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(517, 506)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.chkActive)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.tabQuery)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(358, 481)
        Me.Name = "frmQueryEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Query Editor"
        Me.grpSelect.ResumeLayout(False)
        Me.grpSelect.PerformLayout()
        Me.grpWhere.ResumeLayout(False)
        Me.grpWhere.PerformLayout()
        Me.grpOrderby.ResumeLayout(False)
        Me.grpOrderby.PerformLayout()
        Me.tabQuery.ResumeLayout(False)
        Me.tabStandard.ResumeLayout(False)
        Me.tabAdvanced.ResumeLayout(False)
        Me.tabAdvanced.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtWhere As System.Windows.Forms.TextBox
    Friend WithEvents txtOrderby As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cboOrderby As System.Windows.Forms.ComboBox
    Friend WithEvents cboWhere As System.Windows.Forms.ComboBox
    Friend WithEvents txtSelect As System.Windows.Forms.TextBox
    Friend WithEvents grpSelect As System.Windows.Forms.GroupBox
    Friend WithEvents cboSelect As System.Windows.Forms.ComboBox
    Friend WithEvents grpWhere As System.Windows.Forms.GroupBox
    Friend WithEvents grpOrderby As System.Windows.Forms.GroupBox
    Friend WithEvents chkSubheading As System.Windows.Forms.CheckBox
    Friend WithEvents btnWhere As System.Windows.Forms.Button
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents btnOrderby As System.Windows.Forms.Button
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents tabQuery As System.Windows.Forms.TabControl
    Friend WithEvents tabStandard As System.Windows.Forms.TabPage
    Friend WithEvents tabAdvanced As System.Windows.Forms.TabPage
    Friend WithEvents txtAdvSQL As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsBtnCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBtnPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBtnClear As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsBtnTest As System.Windows.Forms.ToolStripButton
End Class
