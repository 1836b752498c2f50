<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.chkShowSplash = New System.Windows.Forms.CheckBox()
        Me.btnPurchase = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.panelSplash = New System.Windows.Forms.Panel()
        Me.lblSQLite = New System.Windows.Forms.Label()
        Me.imgSQLite = New System.Windows.Forms.PictureBox()
        Me.imgRM = New System.Windows.Forms.PictureBox()
        Me.lblSplashCopyright = New System.Windows.Forms.Label()
        Me.lblSplashVersion = New System.Windows.Forms.Label()
        Me.lblSplashBody = New System.Windows.Forms.Label()
        Me.lblSplashTitle = New System.Windows.Forms.Label()
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipPurchase = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipContinue = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipShowSplash = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpLicense = New System.Windows.Forms.GroupBox()
        Me.lblLicenseStatus = New System.Windows.Forms.Label()
        Me.txtLicense = New System.Windows.Forms.TextBox()
        Me.btnEnter = New System.Windows.Forms.Button()
        Me.tipEnter = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSupport = New System.Windows.Forms.Button()
        Me.tipSupport = New System.Windows.Forms.ToolTip(Me.components)
        Me.panelSplash.SuspendLayout()
        CType(Me.imgSQLite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgRM, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLicense.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnContinue
        '
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnContinue.Location = New System.Drawing.Point(327, 384)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(94, 21)
        Me.btnContinue.TabIndex = 4
        Me.btnContinue.Text = "Continue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'chkShowSplash
        '
        Me.chkShowSplash.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowSplash.AutoSize = True
        Me.chkShowSplash.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkShowSplash.Location = New System.Drawing.Point(285, 361)
        Me.chkShowSplash.Name = "chkShowSplash"
        Me.chkShowSplash.Size = New System.Drawing.Size(136, 17)
        Me.chkShowSplash.TabIndex = 1
        Me.chkShowSplash.Text = "Show splash on startup"
        Me.chkShowSplash.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkShowSplash.UseVisualStyleBackColor = True
        '
        'btnPurchase
        '
        Me.btnPurchase.Location = New System.Drawing.Point(135, 384)
        Me.btnPurchase.Name = "btnPurchase"
        Me.btnPurchase.Size = New System.Drawing.Size(73, 21)
        Me.btnPurchase.TabIndex = 3
        Me.btnPurchase.Text = "Purchase"
        Me.btnPurchase.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(56, 384)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(73, 21)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "Help"
        Me.btnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'panelSplash
        '
        Me.panelSplash.BackColor = System.Drawing.Color.White
        Me.panelSplash.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelSplash.Controls.Add(Me.lblSQLite)
        Me.panelSplash.Controls.Add(Me.imgSQLite)
        Me.panelSplash.Controls.Add(Me.imgRM)
        Me.panelSplash.Controls.Add(Me.lblSplashCopyright)
        Me.panelSplash.Controls.Add(Me.lblSplashVersion)
        Me.panelSplash.Controls.Add(Me.lblSplashBody)
        Me.panelSplash.Controls.Add(Me.lblSplashTitle)
        Me.panelSplash.Location = New System.Drawing.Point(12, 12)
        Me.panelSplash.Name = "panelSplash"
        Me.panelSplash.Size = New System.Drawing.Size(461, 231)
        Me.panelSplash.TabIndex = 9
        '
        'lblSQLite
        '
        Me.lblSQLite.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLite.Location = New System.Drawing.Point(15, 210)
        Me.lblSQLite.Name = "lblSQLite"
        Me.lblSQLite.Size = New System.Drawing.Size(100, 16)
        Me.lblSQLite.TabIndex = 7
        Me.lblSQLite.Text = "SQLite 3.7.17"
        Me.lblSQLite.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'imgSQLite
        '
        Me.imgSQLite.Image = CType(resources.GetObject("imgSQLite.Image"), System.Drawing.Image)
        Me.imgSQLite.Location = New System.Drawing.Point(26, 172)
        Me.imgSQLite.Name = "imgSQLite"
        Me.imgSQLite.Size = New System.Drawing.Size(80, 37)
        Me.imgSQLite.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgSQLite.TabIndex = 6
        Me.imgSQLite.TabStop = False
        '
        'imgRM
        '
        Me.imgRM.Image = CType(resources.GetObject("imgRM.Image"), System.Drawing.Image)
        Me.imgRM.Location = New System.Drawing.Point(16, 12)
        Me.imgRM.Name = "imgRM"
        Me.imgRM.Size = New System.Drawing.Size(100, 108)
        Me.imgRM.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgRM.TabIndex = 5
        Me.imgRM.TabStop = False
        '
        'lblSplashCopyright
        '
        Me.lblSplashCopyright.Location = New System.Drawing.Point(16, 123)
        Me.lblSplashCopyright.Name = "lblSplashCopyright"
        Me.lblSplashCopyright.Size = New System.Drawing.Size(100, 43)
        Me.lblSplashCopyright.TabIndex = 4
        Me.lblSplashCopyright.Text = "Copyright"
        Me.lblSplashCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSplashVersion
        '
        Me.lblSplashVersion.Location = New System.Drawing.Point(129, 52)
        Me.lblSplashVersion.Name = "lblSplashVersion"
        Me.lblSplashVersion.Size = New System.Drawing.Size(315, 25)
        Me.lblSplashVersion.TabIndex = 3
        Me.lblSplashVersion.Text = "Version"
        Me.lblSplashVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSplashBody
        '
        Me.lblSplashBody.Font = New System.Drawing.Font("Trebuchet MS", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashBody.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.lblSplashBody.Location = New System.Drawing.Point(129, 77)
        Me.lblSplashBody.Name = "lblSplashBody"
        Me.lblSplashBody.Size = New System.Drawing.Size(315, 145)
        Me.lblSplashBody.TabIndex = 2
        Me.lblSplashBody.Text = "Body"
        Me.lblSplashBody.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSplashTitle
        '
        Me.lblSplashTitle.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSplashTitle.Font = New System.Drawing.Font("Trebuchet MS", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashTitle.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.lblSplashTitle.Location = New System.Drawing.Point(122, 12)
        Me.lblSplashTitle.Name = "lblSplashTitle"
        Me.lblSplashTitle.Size = New System.Drawing.Size(322, 40)
        Me.lblSplashTitle.TabIndex = 1
        Me.lblSplashTitle.Text = "Title"
        Me.lblSplashTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpLicense
        '
        Me.grpLicense.Controls.Add(Me.lblLicenseStatus)
        Me.grpLicense.Controls.Add(Me.txtLicense)
        Me.grpLicense.Controls.Add(Me.btnEnter)
        Me.grpLicense.Location = New System.Drawing.Point(11, 249)
        Me.grpLicense.Name = "grpLicense"
        Me.grpLicense.Size = New System.Drawing.Size(462, 99)
        Me.grpLicense.TabIndex = 10
        Me.grpLicense.TabStop = False
        Me.grpLicense.Text = "License"
        '
        'lblLicenseStatus
        '
        Me.lblLicenseStatus.BackColor = System.Drawing.Color.White
        Me.lblLicenseStatus.Location = New System.Drawing.Point(15, 21)
        Me.lblLicenseStatus.Name = "lblLicenseStatus"
        Me.lblLicenseStatus.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblLicenseStatus.Size = New System.Drawing.Size(431, 36)
        Me.lblLicenseStatus.TabIndex = 3
        Me.lblLicenseStatus.Text = "License status"
        Me.lblLicenseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(57, 66)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(250, 20)
        Me.txtLicense.TabIndex = 1
        '
        'btnEnter
        '
        Me.btnEnter.Location = New System.Drawing.Point(316, 66)
        Me.btnEnter.Name = "btnEnter"
        Me.btnEnter.Size = New System.Drawing.Size(73, 21)
        Me.btnEnter.TabIndex = 2
        Me.btnEnter.Text = "Enter"
        Me.btnEnter.UseVisualStyleBackColor = True
        '
        'btnSupport
        '
        Me.btnSupport.Location = New System.Drawing.Point(214, 384)
        Me.btnSupport.Name = "btnSupport"
        Me.btnSupport.Size = New System.Drawing.Size(73, 21)
        Me.btnSupport.TabIndex = 11
        Me.btnSupport.Text = "Support"
        Me.btnSupport.UseVisualStyleBackColor = True
        '
        'frmSplash
        '
        Me.AcceptButton = Me.btnContinue
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(487, 417)
        Me.Controls.Add(Me.btnSupport)
        Me.Controls.Add(Me.grpLicense)
        Me.Controls.Add(Me.panelSplash)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnPurchase)
        Me.Controls.Add(Me.chkShowSplash)
        Me.Controls.Add(Me.btnContinue)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSplash"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Caption"
        Me.panelSplash.ResumeLayout(False)
        CType(Me.imgSQLite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgRM, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLicense.ResumeLayout(False)
        Me.grpLicense.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents chkShowSplash As System.Windows.Forms.CheckBox
    Friend WithEvents btnPurchase As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents panelSplash As System.Windows.Forms.Panel
    Friend WithEvents lblSplashBody As System.Windows.Forms.Label
    Friend WithEvents lblSplashTitle As System.Windows.Forms.Label
    Friend WithEvents lblSplashVersion As System.Windows.Forms.Label
    Friend WithEvents lblSplashCopyright As System.Windows.Forms.Label
    Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents tipPurchase As System.Windows.Forms.ToolTip
    Friend WithEvents tipContinue As System.Windows.Forms.ToolTip
    Friend WithEvents tipShowSplash As System.Windows.Forms.ToolTip
    Friend WithEvents grpLicense As System.Windows.Forms.GroupBox
    Friend WithEvents lblLicenseStatus As System.Windows.Forms.Label
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents btnEnter As System.Windows.Forms.Button
    Friend WithEvents tipEnter As System.Windows.Forms.ToolTip
    Friend WithEvents imgSQLite As System.Windows.Forms.PictureBox
    Friend WithEvents imgRM As System.Windows.Forms.PictureBox
    Friend WithEvents lblSQLite As System.Windows.Forms.Label
    Friend WithEvents btnSupport As System.Windows.Forms.Button
    Friend WithEvents tipSupport As System.Windows.Forms.ToolTip
End Class
