<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.label_Caption = New System.Windows.Forms.Label()
        Me.grpMindManager = New System.Windows.Forms.GroupBox()
        Me.chkRM2Compat = New System.Windows.Forms.CheckBox()
        Me.chkScanJournals = New System.Windows.Forms.CheckBox()
        Me.chkPrivateStartDates = New System.Windows.Forms.CheckBox()
        Me.chkAutoDelegation = New System.Windows.Forms.CheckBox()
        Me.chkInheritInTrees = New System.Windows.Forms.CheckBox()
        Me.chkFunnelTimelines = New System.Windows.Forms.CheckBox()
        Me.chkAccumulateAssets = New System.Windows.Forms.CheckBox()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.btnPUI = New System.Windows.Forms.Button()
        Me.grpDictionaries = New System.Windows.Forms.GroupBox()
        Me.btnDictionaryFolder = New System.Windows.Forms.Button()
        Me.lblDictionaryFolder = New System.Windows.Forms.Label()
        Me.txtDictionaryFolder = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpCaching = New System.Windows.Forms.GroupBox()
        Me.chkPersistDatabaseFile = New System.Windows.Forms.CheckBox()
        Me.chkUseCacheFiles = New System.Windows.Forms.CheckBox()
        Me.chkRefreshCacheFiles = New System.Windows.Forms.CheckBox()
        Me.grpGeneral = New System.Windows.Forms.GroupBox()
        Me.chkShowSplash = New System.Windows.Forms.CheckBox()
        Me.btnRestoreDefaults = New System.Windows.Forms.Button()
        Me.fbDictionariesLocation = New System.Windows.Forms.FolderBrowserDialog()
        Me.grpMindManager.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.grpDictionaries.SuspendLayout()
        Me.grpCaching.SuspendLayout()
        Me.grpGeneral.SuspendLayout()
        Me.SuspendLayout()
        '
        'label_Caption
        '
        Me.label_Caption.AutoSize = True
        Me.label_Caption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_Caption.Location = New System.Drawing.Point(4, 8)
        Me.label_Caption.Name = "label_Caption"
        Me.label_Caption.Size = New System.Drawing.Size(178, 16)
        Me.label_Caption.TabIndex = 0
        Me.label_Caption.Text = "ResultsManager Options"
        '
        'grpMindManager
        '
        Me.grpMindManager.Controls.Add(Me.chkRM2Compat)
        Me.grpMindManager.Controls.Add(Me.chkScanJournals)
        Me.grpMindManager.Controls.Add(Me.chkPrivateStartDates)
        Me.grpMindManager.Controls.Add(Me.chkAutoDelegation)
        Me.grpMindManager.Controls.Add(Me.chkInheritInTrees)
        Me.grpMindManager.Controls.Add(Me.chkFunnelTimelines)
        Me.grpMindManager.Location = New System.Drawing.Point(7, 76)
        Me.grpMindManager.Name = "grpMindManager"
        Me.grpMindManager.Size = New System.Drawing.Size(370, 157)
        Me.grpMindManager.TabIndex = 3
        Me.grpMindManager.TabStop = False
        Me.grpMindManager.Text = "MindManager maps"
        '
        'chkRM2Compat
        '
        Me.chkRM2Compat.AutoSize = True
        Me.chkRM2Compat.Location = New System.Drawing.Point(12, 111)
        Me.chkRM2Compat.Name = "chkRM2Compat"
        Me.chkRM2Compat.Size = New System.Drawing.Size(201, 17)
        Me.chkRM2Compat.TabIndex = 35
        Me.chkRM2Compat.Text = "ResultsManager 2 compatibility mode"
        Me.chkRM2Compat.UseVisualStyleBackColor = True
        '
        'chkScanJournals
        '
        Me.chkScanJournals.AutoSize = True
        Me.chkScanJournals.Location = New System.Drawing.Point(12, 88)
        Me.chkScanJournals.Name = "chkScanJournals"
        Me.chkScanJournals.Size = New System.Drawing.Size(252, 17)
        Me.chkScanJournals.TabIndex = 30
        Me.chkScanJournals.Text = "Scan Journal topics in all maps (override setting)"
        Me.chkScanJournals.UseVisualStyleBackColor = True
        '
        'chkPrivateStartDates
        '
        Me.chkPrivateStartDates.AutoSize = True
        Me.chkPrivateStartDates.Location = New System.Drawing.Point(12, 134)
        Me.chkPrivateStartDates.Name = "chkPrivateStartDates"
        Me.chkPrivateStartDates.Size = New System.Drawing.Size(196, 17)
        Me.chkPrivateStartDates.TabIndex = 40
        Me.chkPrivateStartDates.Text = "Use private Start Dates on Activities"
        Me.chkPrivateStartDates.UseVisualStyleBackColor = True
        '
        'chkAutoDelegation
        '
        Me.chkAutoDelegation.AutoSize = True
        Me.chkAutoDelegation.Location = New System.Drawing.Point(12, 65)
        Me.chkAutoDelegation.Name = "chkAutoDelegation"
        Me.chkAutoDelegation.Size = New System.Drawing.Size(224, 17)
        Me.chkAutoDelegation.TabIndex = 25
        Me.chkAutoDelegation.Text = "Automatic delegation of activity ownership"
        Me.chkAutoDelegation.UseVisualStyleBackColor = True
        '
        'chkInheritInTrees
        '
        Me.chkInheritInTrees.AutoSize = True
        Me.chkInheritInTrees.Location = New System.Drawing.Point(12, 42)
        Me.chkInheritInTrees.Name = "chkInheritInTrees"
        Me.chkInheritInTrees.Size = New System.Drawing.Size(196, 17)
        Me.chkInheritInTrees.TabIndex = 20
        Me.chkInheritInTrees.Text = "Inherit activity properties within trees"
        Me.chkInheritInTrees.UseVisualStyleBackColor = True
        '
        'chkFunnelTimelines
        '
        Me.chkFunnelTimelines.AutoSize = True
        Me.chkFunnelTimelines.Location = New System.Drawing.Point(12, 19)
        Me.chkFunnelTimelines.Name = "chkFunnelTimelines"
        Me.chkFunnelTimelines.Size = New System.Drawing.Size(240, 17)
        Me.chkFunnelTimelines.TabIndex = 15
        Me.chkFunnelTimelines.Text = "Support Funnel Timelines project visualisation"
        Me.chkFunnelTimelines.UseVisualStyleBackColor = True
        '
        'chkAccumulateAssets
        '
        Me.chkAccumulateAssets.AutoSize = True
        Me.chkAccumulateAssets.Location = New System.Drawing.Point(12, 19)
        Me.chkAccumulateAssets.Name = "chkAccumulateAssets"
        Me.chkAccumulateAssets.Size = New System.Drawing.Size(180, 17)
        Me.chkAccumulateAssets.TabIndex = 45
        Me.chkAccumulateAssets.Text = "Build Asset Dictionaries from files"
        Me.chkAccumulateAssets.UseVisualStyleBackColor = True
        '
        'PanelMain
        '
        Me.PanelMain.AutoScroll = True
        Me.PanelMain.AutoScrollMargin = New System.Drawing.Size(0, 10)
        Me.PanelMain.Controls.Add(Me.btnPUI)
        Me.PanelMain.Controls.Add(Me.grpDictionaries)
        Me.PanelMain.Controls.Add(Me.btnCancel)
        Me.PanelMain.Controls.Add(Me.btnOK)
        Me.PanelMain.Controls.Add(Me.grpCaching)
        Me.PanelMain.Controls.Add(Me.grpGeneral)
        Me.PanelMain.Controls.Add(Me.btnRestoreDefaults)
        Me.PanelMain.Controls.Add(Me.label_Caption)
        Me.PanelMain.Controls.Add(Me.grpMindManager)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(400, 395)
        Me.PanelMain.TabIndex = 4
        '
        'btnPUI
        '
        Me.btnPUI.Location = New System.Drawing.Point(130, 432)
        Me.btnPUI.Name = "btnPUI"
        Me.btnPUI.Size = New System.Drawing.Size(117, 23)
        Me.btnPUI.TabIndex = 105
        Me.btnPUI.Text = "Reload Package"
        Me.btnPUI.UseVisualStyleBackColor = True
        '
        'grpDictionaries
        '
        Me.grpDictionaries.Controls.Add(Me.btnDictionaryFolder)
        Me.grpDictionaries.Controls.Add(Me.lblDictionaryFolder)
        Me.grpDictionaries.Controls.Add(Me.txtDictionaryFolder)
        Me.grpDictionaries.Controls.Add(Me.chkAccumulateAssets)
        Me.grpDictionaries.Location = New System.Drawing.Point(7, 239)
        Me.grpDictionaries.Name = "grpDictionaries"
        Me.grpDictionaries.Size = New System.Drawing.Size(370, 94)
        Me.grpDictionaries.TabIndex = 104
        Me.grpDictionaries.TabStop = False
        Me.grpDictionaries.Text = "Asset Dictionaries"
        '
        'btnDictionaryFolder
        '
        Me.btnDictionaryFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDictionaryFolder.Image = CType(resources.GetObject("btnDictionaryFolder.Image"), System.Drawing.Image)
        Me.btnDictionaryFolder.Location = New System.Drawing.Point(335, 62)
        Me.btnDictionaryFolder.Name = "btnDictionaryFolder"
        Me.btnDictionaryFolder.Size = New System.Drawing.Size(24, 20)
        Me.btnDictionaryFolder.TabIndex = 55
        Me.btnDictionaryFolder.UseVisualStyleBackColor = True
        '
        'lblDictionaryFolder
        '
        Me.lblDictionaryFolder.AutoSize = True
        Me.lblDictionaryFolder.Location = New System.Drawing.Point(9, 42)
        Me.lblDictionaryFolder.Name = "lblDictionaryFolder"
        Me.lblDictionaryFolder.Size = New System.Drawing.Size(135, 13)
        Me.lblDictionaryFolder.TabIndex = 32
        Me.lblDictionaryFolder.Text = "Dictionary storage location:"
        '
        'txtDictionaryFolder
        '
        Me.txtDictionaryFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDictionaryFolder.Location = New System.Drawing.Point(12, 62)
        Me.txtDictionaryFolder.Name = "txtDictionaryFolder"
        Me.txtDictionaryFolder.Size = New System.Drawing.Size(317, 20)
        Me.txtDictionaryFolder.TabIndex = 50
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(318, 432)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(59, 23)
        Me.btnCancel.TabIndex = 102
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(253, 432)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(59, 23)
        Me.btnOK.TabIndex = 101
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        Me.btnOK.Visible = False
        '
        'grpCaching
        '
        Me.grpCaching.Controls.Add(Me.chkPersistDatabaseFile)
        Me.grpCaching.Controls.Add(Me.chkUseCacheFiles)
        Me.grpCaching.Controls.Add(Me.chkRefreshCacheFiles)
        Me.grpCaching.Location = New System.Drawing.Point(7, 339)
        Me.grpCaching.Name = "grpCaching"
        Me.grpCaching.Size = New System.Drawing.Size(370, 87)
        Me.grpCaching.TabIndex = 7
        Me.grpCaching.TabStop = False
        Me.grpCaching.Text = "Caching"
        '
        'chkPersistDatabaseFile
        '
        Me.chkPersistDatabaseFile.AutoSize = True
        Me.chkPersistDatabaseFile.Location = New System.Drawing.Point(12, 65)
        Me.chkPersistDatabaseFile.Name = "chkPersistDatabaseFile"
        Me.chkPersistDatabaseFile.Size = New System.Drawing.Size(157, 17)
        Me.chkPersistDatabaseFile.TabIndex = 70
        Me.chkPersistDatabaseFile.Text = "Retain database file on disk"
        Me.chkPersistDatabaseFile.UseVisualStyleBackColor = True
        '
        'chkUseCacheFiles
        '
        Me.chkUseCacheFiles.AutoSize = True
        Me.chkUseCacheFiles.Location = New System.Drawing.Point(12, 19)
        Me.chkUseCacheFiles.Name = "chkUseCacheFiles"
        Me.chkUseCacheFiles.Size = New System.Drawing.Size(191, 17)
        Me.chkUseCacheFiles.TabIndex = 60
        Me.chkUseCacheFiles.Text = "Cache files to speed up processing"
        Me.chkUseCacheFiles.UseVisualStyleBackColor = True
        '
        'chkRefreshCacheFiles
        '
        Me.chkRefreshCacheFiles.AutoSize = True
        Me.chkRefreshCacheFiles.Location = New System.Drawing.Point(12, 42)
        Me.chkRefreshCacheFiles.Name = "chkRefreshCacheFiles"
        Me.chkRefreshCacheFiles.Size = New System.Drawing.Size(215, 17)
        Me.chkRefreshCacheFiles.TabIndex = 65
        Me.chkRefreshCacheFiles.Text = "Refresh all cache files (this session only)"
        Me.chkRefreshCacheFiles.UseVisualStyleBackColor = True
        '
        'grpGeneral
        '
        Me.grpGeneral.Controls.Add(Me.chkShowSplash)
        Me.grpGeneral.Location = New System.Drawing.Point(7, 27)
        Me.grpGeneral.Name = "grpGeneral"
        Me.grpGeneral.Size = New System.Drawing.Size(370, 43)
        Me.grpGeneral.TabIndex = 6
        Me.grpGeneral.TabStop = False
        Me.grpGeneral.Text = "General"
        '
        'chkShowSplash
        '
        Me.chkShowSplash.AutoSize = True
        Me.chkShowSplash.Location = New System.Drawing.Point(12, 19)
        Me.chkShowSplash.Name = "chkShowSplash"
        Me.chkShowSplash.Size = New System.Drawing.Size(176, 17)
        Me.chkShowSplash.TabIndex = 5
        Me.chkShowSplash.Text = "Show splash dialogue at launch"
        Me.chkShowSplash.UseVisualStyleBackColor = True
        '
        'btnRestoreDefaults
        '
        Me.btnRestoreDefaults.Location = New System.Drawing.Point(7, 432)
        Me.btnRestoreDefaults.Name = "btnRestoreDefaults"
        Me.btnRestoreDefaults.Size = New System.Drawing.Size(117, 23)
        Me.btnRestoreDefaults.TabIndex = 100
        Me.btnRestoreDefaults.Text = "Restore Defaults"
        Me.btnRestoreDefaults.UseVisualStyleBackColor = True
        '
        'frmOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(400, 395)
        Me.Controls.Add(Me.PanelMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(600, 600)
        Me.MinimumSize = New System.Drawing.Size(400, 395)
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.grpMindManager.ResumeLayout(False)
        Me.grpMindManager.PerformLayout()
        Me.PanelMain.ResumeLayout(False)
        Me.PanelMain.PerformLayout()
        Me.grpDictionaries.ResumeLayout(False)
        Me.grpDictionaries.PerformLayout()
        Me.grpCaching.ResumeLayout(False)
        Me.grpCaching.PerformLayout()
        Me.grpGeneral.ResumeLayout(False)
        Me.grpGeneral.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents label_Caption As System.Windows.Forms.Label
    Friend WithEvents grpMindManager As System.Windows.Forms.GroupBox
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents chkFunnelTimelines As System.Windows.Forms.CheckBox
    Friend WithEvents btnRestoreDefaults As System.Windows.Forms.Button
    Friend WithEvents grpGeneral As System.Windows.Forms.GroupBox
    Friend WithEvents chkShowSplash As System.Windows.Forms.CheckBox
    Friend WithEvents chkInheritInTrees As System.Windows.Forms.CheckBox
    Friend WithEvents grpCaching As System.Windows.Forms.GroupBox
    Friend WithEvents chkRefreshCacheFiles As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseCacheFiles As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoDelegation As System.Windows.Forms.CheckBox
    Friend WithEvents chkPersistDatabaseFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkAccumulateAssets As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents chkPrivateStartDates As System.Windows.Forms.CheckBox
    Friend WithEvents grpDictionaries As System.Windows.Forms.GroupBox
    Friend WithEvents btnDictionaryFolder As System.Windows.Forms.Button
    Friend WithEvents lblDictionaryFolder As System.Windows.Forms.Label
    Friend WithEvents txtDictionaryFolder As System.Windows.Forms.TextBox
    Friend WithEvents fbDictionariesLocation As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents chkScanJournals As System.Windows.Forms.CheckBox
    Friend WithEvents chkRM2Compat As System.Windows.Forms.CheckBox
    Friend WithEvents btnPUI As System.Windows.Forms.Button
End Class
