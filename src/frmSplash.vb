''' <summary>
''' A splash form that also serves as an about box. On load it fills captions and tooltips from
''' resource strings, then p_Resize shows or hides the license entry, purchase and support controls
''' from the license status and the about-mode flag. Clicks on the panel or text labels just close
''' the form. The help, purchase, support and continue buttons go through p_SaveAndClose, which
''' stores the show-splash choice unless it is forced. b__ShowAsAboutDialogue must be set before the
''' form loads, because Load and p_Resize read it.
''' </summary>
Public Class frmSplash
  ''' <summary>
  ''' When True, the continue button reads as OK, and the license entry and support button are shown
  ''' whatever the license status.
  ''' </summary>
  Friend b__ShowAsAboutDialogue As Boolean = False
#Region "Initialisation"
  '------------------------------------------------------------------------------
  Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    StartPosition = FormStartPosition.CenterParent
    Text = f_Format(My.Resources.T_SplashCaption)
    lblSplashTitle.Text = f_Format(My.Resources.T_SplashTitle)
    lblSplashVersion.Text = f_Format(My.Resources.T_SplashVersion)
    ' The help button's cropped caption is passed into the body text, so the body names that
    ' button with the same label it carries.
    lblSplashBody.Text = f_Format(My.Resources.T_SplashBody, Format(Ribbon.f_CropShortcut(My.Resources.T_BtnHelpFileCaption)))
    lblSplashCopyright.Text = f_Format(My.Resources.T_SplashCopy)
    lblSQLite.Text = f_Format(My.Resources.T_SQLiteInfo)
    grpLicense.Text = f_Format(My.Resources.T_SplashLicense)
    ' The crop runs both before and after formatting, so shortcut markers are removed from the raw
    ' resource and from whatever f_Format returns.
    btnEnter.Text = Ribbon.f_CropShortcut(f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnEnterCaption)))
    p_SetToolTip(tipEnter, btnEnter, f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnEnterTip)))

    chkShowSplash.Text = f_Format(Ribbon.f_CropShortcut(My.Resources.T_ChkShowSplashCaption))
    ' The tooltip is given the ribbon tab, group and about-button captions as arguments, so it can
    ' name where the about command sits on the ribbon.
    p_SetToolTip(tipShowSplash, chkShowSplash, f_Format(My.Resources.T_ChkShowSplashTip, f_Format(Ribbon.f_CropShortcut(My.Resources.T_TabCaption)), f_Format(Ribbon.f_CropShortcut(My.Resources.T_GrpHelpCaption)), f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnAboutInfoCaption))))
    btnHelp.Text = Ribbon.f_CropShortcut(f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnHelpFileCaption)))
    p_SetToolTip(tipHelp, btnHelp, f_Format(My.Resources.T_BtnHelpFileTip))
    btnPurchase.Text = Ribbon.f_CropShortcut(f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnPurchaseCaption)))
    p_SetToolTip(tipPurchase, btnPurchase, f_Format(My.Resources.T_BtnPurchaseTip))
    btnSupport.Text = Ribbon.f_CropShortcut(f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnSupportCaption)))
    p_SetToolTip(tipSupport, btnSupport, f_Format(My.Resources.T_BtnSupportTip))

    If b__ShowAsAboutDialogue Then
      btnContinue.Text = Ribbon.f_CropShortcut(f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnOKCaption)))
      p_SetToolTip(tipContinue, btnContinue, f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnOKTip)))
    Else
      btnContinue.Text = Ribbon.f_CropShortcut(f_Format(Ribbon.f_CropShortcut(My.Resources.T_BtnContinueCaption)))
      p_SetToolTip(tipContinue, btnContinue, f_Format(My.Resources.T_BtnContinueTip))
    End If

    ' Focus starts on the continue/OK button, so a keyboard user can dismiss the form at once.
    btnContinue.Select()
    ' This runs last so its visibility and enabled settings win over anything set above.
    p_Resize()
  End Sub
  '------------------------------------------------------
  Private Sub p_Resize()
    ' For example, a non-expiring license outside about mode gives False, which hides the key box,
    ' Enter and Purchase. In about mode the result is always True.
    Dim b_ShowLicense As Boolean = (o_G.Options.License.LicenseStatus <> clsLicense.enumLicenseKeyStatus.lks_NonExpiring) _
        Or Me.b__ShowAsAboutDialogue
    lblLicenseStatus.Text = o_G.Options.License.LicenseStatusAsString
    lblLicenseStatus.BackColor = o_G.Options.License.LicenseStatusAsColor
    txtLicense.Visible = b_ShowLicense
    btnEnter.Visible = b_ShowLicense
    If b_ShowLicense Then
      txtLicense.Text = o_G.Options.License.KeyText
      ' Setting txtLicense.Text above can raise TextChanged, which enables Enter. This line must
      ' come after it, so the button starts disabled until the user edits the key.
      btnEnter.Enabled = False
    End If


    chkShowSplash.Checked = o_G.Options.ShowSplash
    ' When the splash is forced the box is locked, and p_SaveAndClose also skips saving it.
    chkShowSplash.Enabled = Not o_G.Options.ForceSplash

    btnPurchase.Visible = b_ShowLicense
    btnSupport.Visible = Me.b__ShowAsAboutDialogue
  End Sub
#End Region
#Region "Mouse clicks"
  '------------------------------------------------------------------------------
  Private Sub panelSplash_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles panelSplash.Click

    p_Close()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub picSplashTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    p_Close()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub lblSplashTitle_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lblSplashTitle.Click

    p_Close()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub lblSplashVersion_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lblSplashVersion.Click

    p_Close()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub lblSplashBody_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lblSplashBody.Click

    p_Close()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub lblSplashCopyright_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles lblSplashCopyright.Click

    p_Close()
  End Sub
#End Region
#Region "License"
  '------------------------------------------------------------------------------
  Private Sub p_txtLicense_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLicense.TextChanged
    ' Any edit at all, including one that restores the original text, enables Enter.
    btnEnter.Enabled = True
  End Sub
  '------------------------------------------------------------------------------
  Private Sub btnEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnter.Click
    ' The key goes straight to the shared license options. The version label is then rebuilt and
    ' p_Resize refreshes the status text and colour. p_Resize also reloads the box from KeyText,
    ' which disables Enter again.
    o_G.Options.License.KeyText = txtLicense.Text

    lblSplashVersion.Text = f_Format(My.Resources.T_SplashVersion)

    p_Resize()
  End Sub
#End Region
#Region "Help-file, etc"
  '------------------------------------------------------------------------------
  Private Sub p_Purchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPurchase.Click
    Ribbon.p_PurchaseCommand()
    ' Like the other command buttons, this closes the form after the command and saves the
    ' show-splash choice.
    p_SaveAndClose()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub btnSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSupport.Click
    Ribbon.p_SupportCommand()
    p_SaveAndClose()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub frmSplash_KeyDown(ByVal o_Sender As Object, ByVal o_KeyEventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    ' F1 opens help and closes the form in the same way as the help button.
    p_ConsumeF1Key(o_KeyEventArgs)
  End Sub
  '------------------------------------------------------------------------------
  Private Sub p_ConsumeF1Key(ByRef o_KeyEventArgs As KeyEventArgs) 'Consume F1 key
    ' KeyPreview lets the form see F1 before the focused control, and
    ' Handled stops the key going any further.
    If o_KeyEventArgs.KeyValue = Keys.F1 Then p_MyHelp() : o_KeyEventArgs.Handled = True
  End Sub
  '------------------------------------------------------------------------------
  Private Sub p_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
    p_MyHelp()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub p_MyHelp()
    ' The help file and page come from the shared options, and the third argument is left empty.
    Ribbon.p_OpenDocument(o_G.Options.VendorHelpFile, o_G.Options.VendorHelpPage, "")
    p_SaveAndClose()
  End Sub
#End Region
#Region "Close"
  '------------------------------------------------------------------------------
  Private Sub p_Continue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
    p_SaveAndClose()
  End Sub
  '------------------------------------------------------
  Private Sub p_SaveAndClose()
    ' If ForceSplash is set, the stored ShowSplash value is left unchanged, whatever the checkbox
    ' shows.
    If Not o_G.Options.ForceSplash Then o_G.Options.ShowSplash = chkShowSplash.Checked
    p_Close()
  End Sub
  '------------------------------------------------------------------------------
  Private Sub p_Close()
    ' This does not save anything, so closing by clicking the panel or a label discards any change
    ' to the show-splash checkbox.
    Me.Close()
  End Sub
#End Region
End Class
