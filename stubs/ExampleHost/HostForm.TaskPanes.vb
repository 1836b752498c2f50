' The example host's task pane area: one page for each visible task pane, showing the add-in's
' window given by the pane's handle. The area is hidden while no pane is visible.

Partial Class HostForm

    Private ReadOnly d__PanePages As New Dictionary(Of MM.TaskPane, TabPage)
    Private ReadOnly d__PaneWindows As New Dictionary(Of MM.TaskPane, Control)
    Private b__SyncingPanes As Boolean = False

    Private Sub p_SyncTaskPanes()
        b__SyncingPanes = True
        Try
            Dim l_Panes As New List(Of MM.TaskPane)
            For i_Pane As Integer = 1 To m__App.TaskPanes.Count
                l_Panes.Add(m__App.TaskPanes(i_Pane))
            Next
            ' Pages of panes deleted or hidden go, their windows back to the add-in.
            For Each m_Pane As MM.TaskPane In d__PanePages.Keys.ToList()
                If Not l_Panes.Contains(m_Pane) OrElse Not m_Pane.Visible Then p_RemovePanePage(m_Pane)
            Next
            For Each m_Pane As MM.TaskPane In l_Panes
                If m_Pane.Visible Then
                    Dim o_Page As TabPage = Nothing
                    If Not d__PanePages.TryGetValue(m_Pane, o_Page) Then
                        o_Page = New TabPage(If(m_Pane.TabCaption.Length > 0, m_Pane.TabCaption, m_Pane.Caption))
                        o__PaneTabs.TabPages.Add(o_Page)
                        d__PanePages(m_Pane) = o_Page
                    End If
                    ' The pane's handle may have been changed by the add-in.
                    Dim o_Window As Control = f_WindowOf(m_Pane.hWnd)
                    Dim o_Shown As Control = Nothing
                    d__PaneWindows.TryGetValue(m_Pane, o_Shown)
                    If o_Shown IsNot o_Window Then
                        If o_Shown IsNot Nothing Then p_Detach(o_Shown)
                        If o_Window IsNot Nothing Then p_Embed(o_Window, o_Page)
                        d__PaneWindows(m_Pane) = o_Window
                    End If
                End If
            Next
            Dim m_Active As MM.TaskPane = m__App.TaskPanes.ActivePane
            If m_Active IsNot Nothing AndAlso d__PanePages.ContainsKey(m_Active) AndAlso o__PaneTabs.SelectedTab IsNot d__PanePages(m_Active) Then
                o__PaneTabs.SelectedTab = d__PanePages(m_Active)
            End If
            o__Split.Panel2Collapsed = (d__PanePages.Count = 0)
        Finally
            b__SyncingPanes = False
        End Try
    End Sub

    Private Sub p_RemovePanePage(ByVal m_Pane As MM.TaskPane)
        Dim o_Window As Control = Nothing
        If d__PaneWindows.TryGetValue(m_Pane, o_Window) AndAlso o_Window IsNot Nothing Then p_Detach(o_Window)
        d__PaneWindows.Remove(m_Pane)
        o__PaneTabs.TabPages.Remove(d__PanePages(m_Pane))
        d__PanePages(m_Pane).Dispose()
        d__PanePages.Remove(m_Pane)
    End Sub

    ''' <summary>
    ''' The user brought a pane's page to the front.
    ''' </summary>
    Private Sub p_PaneTabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If b__SyncingPanes Then Return
        For Each o_Pair In d__PanePages
            If o_Pair.Value Is o__PaneTabs.SelectedTab Then o_Pair.Key.Activate()
        Next
    End Sub

    Private Sub p_DetachPaneWindows()
        For Each m_Pane As MM.TaskPane In d__PanePages.Keys.ToList()
            p_RemovePanePage(m_Pane)
        Next
    End Sub

End Class
