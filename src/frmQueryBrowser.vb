' Lists saved map-part files found under a folder in the host's map parts directory and lets the
' user insert one, or create a new query topic, beneath the topic given to LoadQueries.
' LoadQueries must run first: it stores that topic and builds the tree through the recursive
' p_AddDir, which keeps each file's full path in its node tag. A left click on a file node copies
' that tag into s__SelectedPart and enables Insert, while a double-click also inserts at once.
' Closing drops the stored topic.
Imports System.IO
Imports Mindjet.MindManager.Interop

Friend Class frmQueryBrowser

    ' Dialog for creating and inserting query topics.

    Private m__Topic As Topic = Nothing
    ''' <summary>
    ''' Full path of the chosen part file; while it is empty, p_InsertMapPart does nothing.
    ''' </summary>
    Private s__SelectedPart As String = String.Empty

    ''' <summary>
    ''' Insert starts disabled and stays so until a node carrying a path is clicked.
    ''' </summary>
    Friend Sub LoadQueries(ByVal m_Topic As Topic)

        ' Traverse saved queries folder.

        m__Topic = m_Topic

        ' Disable insert button.
        btnInsert.Enabled = False

        With tvQueries
            ' BeginUpdate and EndUpdate suppress repainting, so the tree is drawn once after the
            ' whole directory walk instead of after every added node.
            .BeginUpdate()
            .BackColor = Color.White
            .Margin = New Padding(3)
            .ItemHeight = 19
            .ShowLines = True
            .Scrollable = True
            .Nodes.Clear()

            ' Default images.
            .ImageList = New ImageList
            ' Empty image.
            Dim s_IconPath As String = My.Resources.T_TreeviewIconNone
            ' The resource name doubles as the image list key, making this bitmap the default icon
            ' for any node that never gets its own key.
            .ImageList.Images.Add(s_IconPath, CType(My.Resources.ResourceManager.GetObject(s_IconPath), Bitmap))
            .ImageKey = s_IconPath
            .SelectedImageKey = s_IconPath

            ' Clear nodes.
            .Nodes.Clear()
            ' Add root folder for recursion.
            p_AddDir(IO.Path.Combine(m_MindManager.Path(MmDirectory.mmDirectoryMapParts), My.Resources.T_AppNameLong), tvQueries, Nothing)

            .EndUpdate()

        End With

    End Sub

    ''' <summary>
    ''' Adds a node for s_Dir under o_DirNode, or at the root when o_DirNode is Nothing, then one
    ''' node per *.mmmp file, then recurses into subfolders with no depth limit. For folder A
    ''' holding x.mmmp and subfolder B, A gets children x then B. Folder nodes get no Tag, which is
    ''' how the click handlers tell them from files.
    ''' </summary>
    Private Sub p_AddDir(ByVal s_Dir As String, _
                         ByVal o_TreeView As TreeView, _
                         ByVal o_DirNode As TreeNode)

        ' Recursively traverse a directory and add queries as a tree view.

        Dim s_IconKey As String = String.Empty

        Dim o_Dir As DirectoryInfo = Nothing
        Dim oa_Files() As FileInfo = New FileInfo() {}
        Dim oa_Dirs() As DirectoryInfo = New DirectoryInfo() {}
        Dim o_Node As TreeNode = Nothing

        ' Any exception ends only this folder's remaining work; nodes already added stay, and the
        ' parent's loop goes on to the next sibling. A missing root folder still gets a node, then
        ' GetFiles throws and leaves it empty.
        Try
            ' Get directory.
            o_Dir = New DirectoryInfo(s_Dir)
            ' Add directory as a subnode.
            If o_DirNode Is Nothing Then
                o_DirNode = o_TreeView.Nodes.Add(o_Dir.Name)
            Else
                o_DirNode = o_DirNode.Nodes.Add(o_Dir.Name)
            End If
            ' Set icon.
            If f_AddBitmapToImageList(o_TreeView.ImageList, _
                                   False, _
                                   My.Resources.T_TreeviewIconLocalDirectory, _
                                   s_IconKey) Then
                ' The key is used only when f_AddBitmapToImageList returns True; otherwise the
                ' node keeps the empty default icon.
                o_DirNode.ImageKey = s_IconKey
                o_DirNode.SelectedImageKey = s_IconKey
            End If

            ' Get files.
            oa_Files = o_Dir.GetFiles("*.mmmp")
            ' Add files to node.
            For Each o_File As FileInfo In oa_Files
                ' Add new file node.
                o_Node = o_DirNode.Nodes.Add(IO.Path.GetFileNameWithoutExtension(o_File.Name))
                ' Store full path in the node's tag.
                o_Node.Tag = o_File.FullName
                ' Set icon.
                If f_AddBitmapToImageList(o_TreeView.ImageList, _
                                       False, _
                                       My.Resources.T_TreeviewIconQuery, _
                                       s_IconKey) Then
                    o_Node.ImageKey = s_IconKey
                    o_Node.SelectedImageKey = s_IconKey
                End If
            Next

            ' Get directories.
            oa_Dirs = o_Dir.GetDirectories
            ' Call function again for each directory.
            For Each o_SubDir As DirectoryInfo In oa_Dirs
                ' Passing this folder's node as parent makes each subfolder nest under it.
                Call p_AddDir(o_SubDir.FullName, _
                              o_TreeView, _
                              o_DirNode)
            Next

        Catch ex As Exception

        End Try

        ' Clean up.
        o_Node = Nothing
        o_Dir = Nothing

    End Sub

    ''' <summary>
    ''' Only hits on a node's icon or label count, so clicks on blank space or expanders leave the
    ''' button as it was. A left click on a folder node disables Insert but keeps the previously
    ''' stored path.
    ''' </summary>
    Private Sub p_tvQueries_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tvQueries.MouseClick

        Dim o_Point As Point = New Point(e.X, e.Y)
        Dim o_HitTestInfo As TreeViewHitTestInfo = Me.tvQueries.HitTest(o_Point)

        ' Single click on node.

        Dim b_Enabled As Boolean = False

        If o_HitTestInfo.Location = TreeViewHitTestLocations.Image OrElse _
           o_HitTestInfo.Location = TreeViewHitTestLocations.Label Then

            Dim o_Node As TreeNode = o_HitTestInfo.Node

            If Not o_Node Is Nothing Then

                Select Case e.Button

                    Case System.Windows.Forms.MouseButtons.Left
                        ' Get part to insert.
                        If Not o_Node.Tag Is Nothing Then
                            s__SelectedPart = o_Node.Tag.ToString
                            b_Enabled = (s__SelectedPart.Length > 0)
                        End If

                        ' Set state of insert button.
                        btnInsert.Enabled = b_Enabled

                    ' Right clicks change neither the stored path nor the button.
                    Case System.Windows.Forms.MouseButtons.Right
                        ' Show context menu.

                End Select

                o_Node = Nothing

            End If

        End If

    End Sub

    ''' <summary>
    ''' Uses the same hit rules as a single click, but a file node is inserted immediately and the
    ''' dialog stays open, unlike the Insert button.
    ''' </summary>
    Private Sub tvQueries_NodeMouseDoubleClick(ByVal sender As Object, _
                                                ByVal e As TreeNodeMouseClickEventArgs) _
                                                Handles tvQueries.NodeMouseDoubleClick

        Dim o_Point As Point = New Point(e.X, e.Y)
        Dim o_HitTestInfo As TreeViewHitTestInfo = Me.tvQueries.HitTest(o_Point)

        ' Double-clicked a valid node?

        Dim b_Enabled As Boolean = False

        If o_HitTestInfo.Location = TreeViewHitTestLocations.Image OrElse _
           o_HitTestInfo.Location = TreeViewHitTestLocations.Label Then

            Dim o_Node As TreeNode = o_HitTestInfo.Node

            If Not o_Node Is Nothing Then

                Select Case e.Button

                    Case System.Windows.Forms.MouseButtons.Left

                        ' Get part to insert.
                        If Not o_Node.Tag Is Nothing Then
                            s__SelectedPart = o_Node.Tag.ToString
                            b_Enabled = (s__SelectedPart.Length > 0)
                            If b_Enabled Then
                                ' Insert immediately.
                                p_InsertMapPart()
                            End If
                        End If

                        ' Set state of insert button.
                        btnInsert.Enabled = b_Enabled

                End Select

                o_Node = Nothing

            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds a "New query" subtopic and opens it for editing. When f_EditQueryBusinessTopic returns
    ''' False, the business type is detached and the topic deleted, so a cancelled edit leaves
    ''' nothing behind. Errors are swallowed.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click

        ' Add new query topic.

        If Not m__Topic Is Nothing Then

            Try

                Dim o_Topic As Topic = m__Topic.AddSubTopic("New query")
                ' Add business type.
                Call p_AttachQueryBusinessType(o_Topic)
                ' Start editing.
                If Not f_EditQueryBusinessTopic(o_Topic) Then
                    ' Remove business type and topic if cancel was clicked.
                    Call p_DetachQueryBusinessType(o_Topic)
                    o_Topic.Delete()
                End If

                ' Select parent map.
                m__Topic.SelectOnly()

            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' The dialog closes even when the insert fails silently.
    ''' </summary>
    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click

        ' Insert part and close dialog.
        Call p_InsertMapPart()

        ' Close dialog.
        Call p_Close()

    End Sub

    ''' <summary>
    ''' Needs both a base topic and a stored path. The path goes to AllSubTopics.Add, and the new
    ''' topic goes to p_ViewBusinessTopic and, when f_IsQueryPacked reports it packed, to
    ''' p_QueryUnpack. The base topic is then reselected and HasMarkers is called for its document.
    ''' Exceptions are swallowed.
    ''' </summary>
    Private Sub p_InsertMapPart()

        ' Insert map part into base topic.

        If m__Topic IsNot Nothing AndAlso _
           s__SelectedPart.Length > 0 Then

            Try

                ' Add new part.
                Dim o_Topic As Topic = m__Topic.AllSubTopics.Add(s__SelectedPart)

                ' Get query text and insert.
                Call p_ViewBusinessTopic(o_Topic, False)
                If f_IsQueryPacked(o_Topic) Then
                    Call p_QueryUnpack(o_Topic)
                End If

                ' Select main topic.
                m__Topic.SelectOnly()

                ' Show markers.
                o_G.Maps(m__Topic.Document, True).HasMarkers()

            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Quit.
        Call p_Close()
    End Sub

    ''' <summary>
    ''' Clearing the topic means Insert and New act only after LoadQueries stores a topic again.
    ''' </summary>
    Private Sub p_Close()

        ' Clean up.
        m__Topic = Nothing
        Me.Close()

    End Sub


End Class
