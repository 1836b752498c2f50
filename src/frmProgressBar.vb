''' <summary>
''' Shows a marquee bar that animates without a known percentage and a status line that callers
''' change through UpdateStatus.
''' </summary>
Friend Class frmProgressBar

    ' Form to show progress bar on.

    Friend Enum enumProgressStatus
        prg_Start = 0
        prg_Preparing = 1
        prg_Scanning = 2
        prg_Querying = 3
        prg_Rendering = 4
        prg_Sending = 5
        prg_Finished = 6

    End Enum

    Private Sub frmProgressBar_Load(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) Handles Me.Load

        ' Title.
        Me.Text = My.Resources.T_AppNameShort
        ' Status indicator.
        pbStatus.Style = ProgressBarStyle.Marquee
        pbStatus.MarqueeAnimationSpeed = 125
        txtStatus.Text = String.Empty

    End Sub

    Friend Sub UpdateStatus(ByVal s_Status As String)

        ' Show or update text of the form.

        pbStatus.Refresh()
        txtStatus.Text = s_Status
        ' Refresh repaints at once rather than waiting for queued paint messages, so a caller busy
        ' on the UI thread still sees the new text.
        txtStatus.Refresh()

    End Sub


End Class
