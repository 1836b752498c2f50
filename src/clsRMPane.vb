' Wraps the frmRMPane form and hosts it in a MindManager task pane. The constructor builds and
' initialises the form. Setting Activated to True creates the task pane around the form's window
' handle; setting it to False clears the form's map and tree and removes the pane. Visible,
' NewlyVisible and Notify consult the pane only while it is activated, and Dump writes the form's
' tree view as an HTML table.
Imports Mindjet.MindManager.Interop


Friend Class clsRMPane

    Private b__Activated As Boolean = False
    Private b__Visible As Boolean = False

    Private o__frmRMPane As frmRMPane = Nothing
    ''' <summary>
    ''' The pane and the two fields below persist between activations, and the same three are passed
    ''' to both TaskPane.f_CreateTaskPane and f_DestroyTaskPane.
    ''' </summary>
    Private m__RMPane As Mindjet.MindManager.Interop.TaskPane = Nothing
    Private b__RMPaneExisted As Boolean = False
    Private i__RMPaneSavedHWnd As Integer = 0

    ''' <summary>
    ''' A failure is reported and leaves the form as Nothing; activating then does nothing, and
    ''' Activated stays False.
    ''' </summary>
    Friend Sub New()
        Try
            If o__frmRMPane Is Nothing Then
                o__frmRMPane = New frmRMPane
                Call o__frmRMPane.Initialise()
            End If
        Catch ex As Exception
            Call Commons.p_HandleError("While creating Task Pane", , ex)
        End Try

    End Sub

    Friend Sub Destroy()
        Call p_DestroyRMPane()
    End Sub
    Private Sub p_DestroyRMPane()
        ' Deactivating first removes the task pane, which is built on this form's handle, before
        ' the form is disposed.
        Me.Activated = False
        If Not o__frmRMPane Is Nothing Then
            o__frmRMPane.Destroy()
            o__frmRMPane.Dispose()
            o__frmRMPane = Nothing
        End If
    End Sub

    Friend Property Activated As Boolean
        Get
            Return b__Activated
        End Get
        Set(ByVal value As Boolean)

            Dim bActivated As Boolean = False

            ' Only a change of value acts, so setting the current value again neither creates a
            ' second pane nor destroys one twice.
            If b__Activated <> value Then
                If value Then
                    'Activated - create pane
                    If Not o__frmRMPane Is Nothing Then

                        ' Assumed activated unless creating the pane throws; reading Handle
                        ' creates the form's window if it does not exist yet.
                        bActivated = True
                        Try
                            Call f_CreateRMPane(o__frmRMPane.Handle,
                                                 Ribbon.f_GetImagePath(My.Resources.T_EditorPaneImage),
                                                 My.Resources.T_AppNameLong,
                                                 My.Resources.T_EditorPaneTab)

                        Catch ex As Exception
                            bActivated = False
                            Call Commons.p_HandleError("While accessing o__frmEditorPane.Handle", , ex)
                        End Try
                    End If
                Else
                    'Deactivated - Destroy Editor Pane

                    If Not (o__frmRMPane Is Nothing) Then
                        ' The map and tree are cleared before the pane goes, so nothing stale
                        ' shows on the next activation.
                        o__frmRMPane.RefreshableMap = Nothing

                        o__frmRMPane.treeviewDash.Nodes.Clear()
                    End If

                    bActivated = False
                    ' Called whether or not the form exists.
                    Call TaskPane.f_DestroyTaskPane(m__RMPane,
                                             b__RMPaneExisted,
                                             i__RMPaneSavedHWnd)
                End If
                b__Activated = bActivated
            End If
        End Set
    End Property
    Friend Property RefreshableMap As clsMap
        Get
            Return o__frmRMPane.RefreshableMap
        End Get
        Set(value As clsMap)
            ' A value set while the form is missing is dropped.
            If Not (o__frmRMPane Is Nothing) Then
                o__frmRMPane.RefreshableMap = value
            End If
        End Set
    End Property
    Friend WriteOnly Property TreeViewTitle As String
        Set(value As String)
            o__frmRMPane.lblTreeview.Text = value
        End Set
    End Property
    Friend ReadOnly Property TreeViewControl As TreeView
        Get
            Return o__frmRMPane.treeviewDash
        End Get
    End Property
    ''' <summary>
    ''' While not activated, the getter returns False without touching the pane. The setter can only
    ''' bring the pane forward: a value of False, or any value while not activated, is ignored.
    ''' </summary>
    Friend Property Visible As Boolean
        Get
            If Not b__Activated Then
                Return False
            Else
                Return m__RMPane.Visible
            End If
        End Get
        Set(ByVal value As Boolean)
            If value AndAlso
                b__Activated AndAlso
                Not m__RMPane.Visible Then
                m__RMPane.Activate()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Acts as an edge detector. Each read stores the current visibility, so it returns True only
    ''' on the first read after the pane goes from hidden to visible. Reads that see hidden,
    ''' visible, visible return False, True, False.
    ''' </summary>
    Friend ReadOnly Property NewlyVisible As Boolean
        Get
            Dim bVisible As Boolean = Me.Visible
            Dim bReturn As Boolean = bVisible And Not b__Visible

            b__Visible = bVisible

            Return bReturn
        End Get
    End Property
    Friend Sub Notify(ByVal o_Map As clsMap,
                      ByVal e_Notification As clsMap.enumMapNotification,
                      ByVal m_Topic As Mindjet.MindManager.Interop.Topic)

        ' Notifications reach the form only while the pane is activated and showing; any others
        ' are dropped, not queued.
        If Me.Activated AndAlso Me.Visible Then
            Call o__frmRMPane.Notify(o_Map, e_Notification)
        End If

    End Sub
    Friend Property ActivePage As enumTaskPanePage
        Get
            Return o__frmRMPane.ActivePage
        End Get
        Set(ByVal value As enumTaskPanePage)
            o__frmRMPane.ActivePage = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the pane around the given window handle, which the Activated setter supplies from the
    ''' form.
    ''' </summary>
    Private Function f_CreateRMPane(ByVal i_HWnd As Integer,
                               ByVal s_IconPath As String,
                               ByVal s_Caption As String,
                               ByVal s_TabCaption As String) As Boolean
        Return TaskPane.f_CreateTaskPane(m__RMPane, b__RMPaneExisted, i__RMPaneSavedHWnd, i_HWnd, s_IconPath, s_Caption, s_TabCaption)
    End Function
    Private Function f_SetRMPaneHWnd(ByVal i_HWnd As Integer) As Boolean

        Return TaskPane.f_SetTaskPaneHWnd(m__RMPane, i_HWnd)

    End Function
    Private Function f_GetRMPaneHWnd() As Integer
        Return TaskPane.f_GetTaskPaneHwnd(m__RMPane)
    End Function
    Friend Enum enumTaskPanePage As Integer
        tpp_None
        tpp_ActivityEditor
        tpp_Dashboard
    End Enum
    ''' <summary>
    ''' The node-count header is written only when the tree is empty; otherwise a bordered table
    ''' with one row per node, depth first, is appended.
    ''' </summary>
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder)

        Dim iChildCount As Integer = TreeViewControl.Nodes.Count
        Dim sHeader As String = String.Format("{0} node(s) in Treeview control", iChildCount.ToString)
        If iChildCount = 0 Then
            Call sb_Dump.AppendLine(String.Format("<p>{0}</p>", sHeader))
        Else
            Call sb_Dump.AppendLine("<table border=" & """" & "1" & """" & " cellspacing=" & """" & "0" & """" & " cellpadding=" & """" & "3" & """" & ">")
            For Each oNode As TreeNode In TreeViewControl.Nodes
                Call p_DumpTreeviewNode(sb_Dump, oNode, 0)
            Next
            Call sb_Dump.AppendLine("</table>" & "<p></p>")
        End If
    End Sub
    Private Sub p_DumpTreeviewNode(ByRef sb_Dump As System.Text.StringBuilder, ByVal o_Node As TreeNode, ByVal i_Level As Integer)

        Dim sIndent As String = String.Empty
        ' Text is cut to 40 characters before HTML encoding, so a 55-character label shows only
        ' its first 40.
        Dim sText As String = System.Web.HttpUtility.HtmlEncode(o_Node.Text.Substring(0, IIf(o_Node.Text.Length > 40, 40, o_Node.Text.Length)))
        Dim sTag As String = String.Empty
        ' The loop runs i_Level + 1 times, so top-level nodes get one indent of three spaces and
        ' level 2 nodes get nine.
        For iLevel As Integer = 0 To i_Level
            sIndent += "&nbsp;&nbsp;&nbsp;"
        Next
        If Not (o_Node.Tag Is Nothing) Then
            ' Tags are shown through ToString and encoded; a missing tag leaves the cell empty.
            sTag = System.Web.HttpUtility.HtmlEncode(o_Node.Tag.ToString)
        End If
        Call sb_Dump.AppendLine(String.Format("<tr><td>{0}{1}</td><td>{2}</td></tr>", sIndent, sText, sTag))
        If o_Node.Nodes.Count > 0 Then
            For Each oNode As TreeNode In o_Node.Nodes
                Call p_DumpTreeviewNode(sb_Dump, oNode, i_Level + 1)
            Next
        End If
    End Sub
End Class
