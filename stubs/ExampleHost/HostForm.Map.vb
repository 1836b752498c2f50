' The example host's map view: the active map as a tree of topics. Selecting a node selects the
' topic, editing a node's text changes the topic, and the context menu holds the commands put on
' the topic menu and, for a business topic, its business type's menu.

Partial Class HostForm

    Private b__TreeChanged As Boolean = False
    Private b__SelectionChanged As Boolean = False
    Private b__SyncingTree As Boolean = False
    Private ReadOnly d__Nodes As New Dictionary(Of String, TreeNode)
    Private m__ShownDocument As MM.Document = Nothing

    ''' <summary>
    ''' Builds the tree of the active map anew, keeping the branches that were collapsed.
    ''' </summary>
    Private Sub p_RebuildTree()
        b__TreeChanged = False
        Dim m_Document As MM.Document = m__App.ActiveDocument
        Dim h_Collapsed As New HashSet(Of String)
        If m_Document Is m__ShownDocument Then
            For Each o_Pair In d__Nodes
                If o_Pair.Value.Nodes.Count > 0 AndAlso Not o_Pair.Value.IsExpanded Then h_Collapsed.Add(o_Pair.Key)
            Next
        End If
        m__ShownDocument = m_Document
        b__SyncingTree = True
        o__Tree.BeginUpdate()
        Try
            o__Tree.Nodes.Clear()
            d__Nodes.Clear()
            If m_Document IsNot Nothing AndAlso m_Document.CentralTopic IsNot Nothing Then
                p_AddNode(o__Tree.Nodes, m_Document.CentralTopic)
                For Each m_Topic As MM.Topic In m_Document.FloatingTopics(False)
                    p_AddNode(o__Tree.Nodes, m_Topic)
                Next
                o__Tree.ExpandAll()
                For Each s_Guid As String In h_Collapsed
                    If d__Nodes.ContainsKey(s_Guid) Then d__Nodes(s_Guid).Collapse(True)
                Next
            End If
        Finally
            o__Tree.EndUpdate()
            b__SyncingTree = False
        End Try
        p_ShowSelection()
        p_ShowTitle()
    End Sub

    Private Sub p_AddNode(ByVal o_Nodes As TreeNodeCollection, ByVal m_Topic As MM.Topic)
        Dim o_Node As TreeNode = o_Nodes.Add(m_Topic.Text)
        o_Node.Tag = m_Topic
        If m_Topic.BusinessTopic.BusinessTypeUri.Length > 0 Then o_Node.ForeColor = Color.DarkBlue
        d__Nodes(m_Topic.Guid) = o_Node
        For Each m_Sub As MM.Topic In m_Topic.SubTopics(False)
            p_AddNode(o_Node.Nodes, m_Sub)
        Next
        For Each m_Callout As MM.Topic In m_Topic.CalloutTopics(False)
            p_AddNode(o_Node.Nodes, m_Callout)
        Next
    End Sub

    ''' <summary>
    ''' The tree shows the map's primary selected topic, and the other selected ones highlighted.
    ''' </summary>
    Private Sub p_ShowSelection()
        b__SelectionChanged = False
        Dim m_Document As MM.Document = m__App.ActiveDocument
        If m_Document Is Nothing Then Return
        Dim m_Topic As MM.Topic = m_Document.Selection.PrimaryTopic
        Dim o_Node As TreeNode = Nothing
        If m_Topic IsNot Nothing Then d__Nodes.TryGetValue(m_Topic.Guid, o_Node)
        If o__Tree.SelectedNode IsNot o_Node Then
            b__SyncingTree = True
            o__Tree.SelectedNode = o_Node
            b__SyncingTree = False
        End If
        Dim l_Selected As List(Of Object) = m_Document.Selection.Cast(Of Object).ToList()
        For Each o_Node In d__Nodes.Values
            o_Node.BackColor = If(l_Selected.Contains(o_Node.Tag), Color.LightSteelBlue, Color.Empty)
        Next
    End Sub

    Private Sub p_ShowTitle()
        Dim m_Document As MM.Document = m__App.ActiveDocument
        Text = If(m_Document Is Nothing, "Example host", m_Document.Name & " - Example host")
    End Sub

    Private Function f_NodeTopic(ByVal o_Node As TreeNode) As MM.Topic
        If o_Node Is Nothing Then Return Nothing
        Dim m_Topic As MM.Topic = TryCast(o_Node.Tag, MM.Topic)
        If m_Topic Is Nothing OrElse Not m_Topic.IsValid Then Return Nothing
        Return m_Topic
    End Function

    Private Sub p_Tree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        If b__SyncingTree Then Return
        Dim m_Topic As MM.Topic = f_NodeTopic(e.Node)
        If m_Topic IsNot Nothing Then m_Topic.SelectOnly()
    End Sub

    ''' <summary>
    ''' Ctrl+click adds the topic to the selection instead of selecting only it.
    ''' </summary>
    Private Sub p_Tree_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
        If b__SyncingTree OrElse (Control.ModifierKeys And Keys.Control) = 0 Then Return
        Dim m_Topic As MM.Topic = f_NodeTopic(e.Node)
        If m_Topic Is Nothing Then Return
        e.Cancel = True
        m_Topic.Document.Selection.Add(m_Topic)
    End Sub

    Private Sub p_Tree_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs)
        If e.Label Is Nothing Then Return
        Dim m_Topic As MM.Topic = f_NodeTopic(e.Node)
        If m_Topic IsNot Nothing Then m_Topic.Text = e.Label
    End Sub

    ''' <summary>
    ''' A right click selects the topic and shows its context menu.
    ''' </summary>
    Private Sub p_Tree_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs)
        If e.Button <> MouseButtons.Right Then Return
        o__Tree.SelectedNode = e.Node
        Dim m_Topic As MM.Topic = f_NodeTopic(e.Node)
        If m_Topic Is Nothing Then Return
        Dim o_Menu As New ContextMenuStrip()
        For Each m_Command As MM.Command In m__App.Commands
            If m_Command.IsOnDynamicMenu(MM.MmDynamicMenu.mmDynamicMenuContextTopic) Then
                o_Menu.Items.Add(f_MenuItem(m_Command))
            End If
        Next
        Dim m_Type As MM.BusinessType = f_BusinessTypeOf(m_Topic)
        If m_Type IsNot Nothing Then
            If o_Menu.Items.Count > 0 Then o_Menu.Items.Add(New ToolStripSeparator())
            If m_Type.Command IsNot Nothing Then
                Dim o_Edit As ToolStripMenuItem = f_MenuItem(m_Type.Command)
                o_Edit.Text = f_UiText(m_Type, MM.MmBusinessTypeUi.mmBusinessTypeUiMenuEdit, o_Edit.Text)
                o_Menu.Items.Add(o_Edit)
            End If
            Dim m_Document As MM.Document = m_Topic.Document
            o_Menu.Items.Add(f_UiText(m_Type, MM.MmBusinessTypeUi.mmBusinessTypeUiMenuRefresh, "Refresh"), Nothing,
                             Sub() m_Type.RaiseRefresh(m_Document, m_Topic))
            o_Menu.Items.Add(f_UiText(m_Type, MM.MmBusinessTypeUi.mmBusinessTypeUiMenuRemove, "Remove"), Nothing,
                             Sub() m_Topic.DataContainer.RemoveDataContainer())
            For Each m_Control As MM.Control In m_Type.ContextMenu
                o_Menu.Items.Add(f_MenuItem(m_Control.Command))
            Next
        End If
        If o_Menu.Items.Count = 0 Then Return
        AddHandler o_Menu.Closed, Sub() BeginInvoke(New MethodInvoker(AddressOf o_Menu.Dispose))
        o_Menu.Show(o__Tree, e.Location)
    End Sub

    ''' <summary>
    ''' A menu item for a command, enabled and checked as its UpdateState says.
    ''' </summary>
    Private Function f_MenuItem(ByVal m_Command As MM.Command) As ToolStripMenuItem
        Dim o_Item As New ToolStripMenuItem(f_Caption(m_Command), f_Image(m_Command.ImagePath))
        o_Item.ToolTipText = m_Command.Tooltip
        Dim b_Enabled As Boolean = True
        Dim b_Checked As Boolean = False
        m_Command.RaiseUpdateState(b_Enabled, b_Checked)
        o_Item.Enabled = b_Enabled
        o_Item.Checked = b_Checked
        AddHandler o_Item.Click, Sub() m_Command.RaiseClick()
        Return o_Item
    End Function

    Private Function f_UiText(ByVal m_Type As MM.BusinessType, ByVal e_Ui As MM.MmBusinessTypeUi, ByVal s_Default As String) As String
        Dim s_Text As String = m_Type.UiText(e_Ui)
        Return If(s_Text.Length > 0, s_Text, s_Default)
    End Function

    ''' <summary>
    ''' The registered business type of a business topic; Nothing for other topics.
    ''' </summary>
    Private Function f_BusinessTypeOf(ByVal m_Topic As MM.Topic) As MM.BusinessType
        Dim s_Uri As String = m_Topic.BusinessTopic.BusinessTypeUri
        If s_Uri.Length = 0 Then Return Nothing
        For i_Type As Integer = 1 To m__App.BusinessTypeRegistry.Count
            If m__App.BusinessTypeRegistry(i_Type).Uri = s_Uri Then Return m__App.BusinessTypeRegistry(i_Type)
        Next
        Return Nothing
    End Function

End Class
