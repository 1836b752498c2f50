' Options dialog whose controls are filled, checked and saved through
' ConnectFunctions.o_G.Options: InitialiseOptionsForm loads the values, ValidateOptionsForm checks
' them and SubmitOptionsForm writes them back. Setting IsStandalone to True switches the form into
' a resizable window with OK and Cancel buttons and fills it. In that mode, OK and closing the
' window both go through validation before anything is saved. Checkbox handlers compare each box
' with the stored option and, when they differ, either warn that the host needs a restart or tick
' the cache-refresh box. The IsInitialising flag silences those reactions while controls are being
' filled.
Option Explicit On
Option Infer Off

Imports Microsoft.VisualBasic.ControlChars

Friend Class frmOptions

    ' system properties
    Private Const I_Margin As Integer = 7
    Private b__IsStandalone As Boolean = False 'Default
    ''' <summary>
    ''' While True, p_IssueRestartWarning and p_ForceCacheRefresh do nothing, so controls set from
    ''' code raise no prompts and tick nothing.
    ''' </summary>
    Private b__IsInitialising As Boolean = False

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        p_Load()
    End Sub
    ''' <summary>
    ''' Kept empty so that showing the form again keeps its current contents; Friend so other code
    ''' can call it.
    ''' </summary>
    Friend Sub p_Load()
        'will run each time form is loaded
        ' ##SUMMARY As called at form Load. 
        ' We do not fully recreate every time the box is shown. Main sub is "Initialise", 
        ' which will recreate the contents to the current Options settings

    End Sub

    ''' <summary>
    ''' Set by callers around code that fills the controls, because each checkbox change fires the
    ''' handlers below.
    ''' </summary>
    Friend Property IsInitialising() As Boolean
        Get
            Return b__IsInitialising
        End Get
        Set(ByVal value As Boolean)
            b__IsInitialising = value
        End Set
    End Property

    Friend Property IsStandalone() As Boolean
        Get
            Return b__IsStandalone
        End Get
        Set(ByVal b_Value As Boolean)
            ' Only a change from False to True does any work; setting it back to False just stores
            ' the flag and leaves the layout and buttons as they are.
            If b_Value <> b__IsStandalone Then
                ' change!
                If b_Value Then
                    ' now in standalone mode 
                    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                    Me.PanelMain.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
                    Me.PanelMain.AutoSize = True
                    Me.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowOnly
                    Me.AutoSize = True
                    Me.MaximizeBox = False
                    Me.MinimizeBox = False

                    ' visible controls
                    Me.btnOK.Visible = True
                    Me.btnCancel.Visible = True

                    ' initialise
                    ConnectFunctions.o_G.Options.InitialiseOptionsForm(Me, False)

                End If
            End If
            b__IsStandalone = b_Value
        End Set
    End Property
    Private Sub BtnRestoreDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreDefaults.Click
        ' Passes True where the standalone setup passes False, refilling the controls from the
        ' defaults instead of the current settings.
        ConnectFunctions.o_G.Options.InitialiseOptionsForm(Me, True)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Outside standalone mode the OK and Cancel handlers do nothing.
        If Me.IsStandalone Then
            If ConnectFunctions.o_G.Options.ValidateOptionsForm(Me, True) Then
                ConnectFunctions.o_G.Options.SubmitOptionsForm(Me)
                ' Close raises FormClosing, which runs ValidateOptionsForm again with False before
                ' the window goes.
                Me.Close()
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Me.IsStandalone Then
            Me.Close()
        End If
    End Sub

    Private Sub frmOptions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If IsStandalone Then
            ' validate form
            Select Case ConnectFunctions.o_G.Options.ValidateOptionsForm(Me, False)
                ' Only a TriState.True result prompts; any other result lets the close go ahead
                ' without a question.
                Case TriState.True
                    ' issue warning
                    Select Case MsgBox(String.Format("Save changes to ResultsManager Options?"), MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore, My.Resources.T_AppNameShort)
                        Case MsgBoxResult.No
                            Exit Sub
                        ' Yes saves and lets the close go ahead, No closes without saving; any
                        ' other answer falls through and cancels the close.
                        Case MsgBoxResult.Yes
                            ConnectFunctions.o_G.Options.SubmitOptionsForm(Me)
                            Exit Sub
                    End Select

                    ' cancel any attempt to close form
                    e.Cancel = True

            End Select

        End If
    End Sub

    Private Sub chkUseCacheFiles_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseCacheFiles.CheckedChanged
        ' The refresh box can be ticked only while cache files are in use, although
        ' p_ForceCacheRefresh still sets its Checked value while it is disabled.
        chkRefreshCacheFiles.Enabled = chkUseCacheFiles.Checked
    End Sub

    Private Sub btnDictionaryFolder_Click(sender As Object, e As System.EventArgs) Handles btnDictionaryFolder.Click

        Using fbDictionariesLocation
            With fbDictionariesLocation
                ' show popup
                .Description = "Select folder for storing Asset Dictionaries"
                ' Opens the dialog at the folder already typed, so cancelling leaves the text
                ' unchanged.
                .SelectedPath = txtDictionaryFolder.Text
                .ShowNewFolderButton = True
                ' show form to prompt for location
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' write changes to Control Panel
                    txtDictionaryFolder.Text = .SelectedPath
                End If
            End With
        End Using

    End Sub

    Private Sub p_IssueRestartWarning()
        If Me.b__IsInitialising Then
        Else
            ' The message names the host from Utilities.f_GetHostBase and its major version from
            ' f_GetRunningHostVersionMajor.
            MsgBox(String.Format("{0} {1} should be restarted after changing this setting", _
                                 Utilities.f_GetHostBase, Utilities.f_GetRunningHostVersionMajor), _
                   MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, My.Resources.T_AppNameLong)
        End If
    End Sub
    Private Sub p_ForceCacheRefresh(ByVal b_CheckboxStatus As Boolean, ByVal b_OptionSetting As Boolean)
        If Me.b__IsInitialising Then
            ' ignore
        Else
            ' Example: the box is ticked (True) while the stored option is False, so the values
            ' differ and refresh is ticked. Turning the box back to match the option does not
            ' untick refresh again.
            If b_CheckboxStatus = b_OptionSetting Then
                ' ignore
            Else
                ' status has changed, force a cache refresh
                chkRefreshCacheFiles.Checked = True

            End If
        End If
    End Sub

#Region "Event Handlers"

    Private Sub chkScanJournals_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkScanJournals.CheckedChanged
        ' Warns only when the box no longer matches the stored setting, so turning it back to
        ' match the setting stays silent.
        If ConnectFunctions.o_G.Options.ScanJournals = chkScanJournals.Checked Then
        Else
            p_IssueRestartWarning()
        End If
    End Sub
    Private Sub chkRM2Compat_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkRM2Compat.CheckedChanged
        If ConnectFunctions.o_G.Options.RM2Compat = chkRM2Compat.Checked Then
        Else
            p_IssueRestartWarning()
        End If
    End Sub
    Private Sub chkFunnelTimelines_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFunnelTimelines.CheckedChanged
        ' These four handlers pass the box state and the stored option, so a difference from the
        ' saved value forces a cache refresh.
        p_ForceCacheRefresh(chkFunnelTimelines.Checked, ConnectFunctions.o_G.Options.FunnelTimelines)
    End Sub

    Private Sub chkInheritInTrees_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInheritInTrees.CheckedChanged
        p_ForceCacheRefresh(chkInheritInTrees.Checked, ConnectFunctions.o_G.Options.InheritInTrees)
    End Sub

    Private Sub chkAutoDelegation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoDelegation.CheckedChanged
        p_ForceCacheRefresh(chkAutoDelegation.Checked, ConnectFunctions.o_G.Options.AutoDelegation)
    End Sub

    Private Sub chkPrivateStartDates_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPrivateStartDates.CheckedChanged
        p_ForceCacheRefresh(chkPrivateStartDates.Checked, ConnectFunctions.o_G.Options.PrivateStartDates)
    End Sub

    Private Sub btnPUI_Click(sender As Object, e As System.EventArgs) Handles btnPUI.Click
        ' issue warning
        If MsgBox("Re-install all package files?" + CrLf + _
                  "This will reset any modifications to map parts, templates, tutorials or documentation", _
                      MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, My.Resources.T_AppNameLong) = MsgBoxResult.Ok Then
            ' re-zip
            ConnectFunctions.o_G.PerUserInit.Install(True)
            ' Runs only after the user answers OK to the prompt, straight after the package files
            ' are reinstalled.
            Ribbon.p_SystemInfo()
        End If
    End Sub
#End Region

End Class
