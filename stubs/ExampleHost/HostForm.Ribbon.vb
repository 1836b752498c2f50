' The example host's ribbon: one page per ribbon tab, its groups side by side, each control
' showing its command. States come from the commands' UpdateState; a click raises Click.

Partial Class HostForm

    ''' <summary>
    ''' Every ribbon item shown, with the control it shows.
    ''' </summary>
    Private ReadOnly l__RibbonItems As New List(Of KeyValuePair(Of ToolStripItem, MM.Control))
    Private ReadOnly d__Images As New Dictionary(Of String, Image)
    Private s__RibbonLayout As String = ""
    Private b__SyncingCombo As Boolean = False

    ''' <summary>
    ''' Tabs, groups and controls as text, to see when the add-in changed the ribbon.
    ''' </summary>
    Private Function f_RibbonLayout() As String
        Dim o_Text As New System.Text.StringBuilder()
        For Each m_Tab As MM.RibbonTab In m__App.Ribbon.Tabs
            o_Text.Append("T").Append(m_Tab.Uri)
            For Each m_Group As MM.RibbonGroup In m_Tab.Groups
                o_Text.Append("G").Append(m_Group.Uri)
                p_AppendControls(o_Text, m_Group.GroupControls)
            Next
        Next
        Return o_Text.ToString()
    End Function

    Private Sub p_AppendControls(ByVal o_Text As System.Text.StringBuilder, ByVal m_Controls As MM.Controls)
        For Each m_Control As MM.Control In m_Controls
            o_Text.Append("C").Append(m_Control.Command.Name).Append("(")
            p_AppendControls(o_Text, m_Control.Controls)
            o_Text.Append(")")
        Next
    End Sub

    Private Sub p_BuildRibbon()
        s__RibbonLayout = f_RibbonLayout()
        l__RibbonItems.Clear()
        o__RibbonTabs.SuspendLayout()
        o__RibbonTabs.TabPages.Clear()
        For Each m_Tab As MM.RibbonTab In m__App.Ribbon.Tabs
            Dim o_Page As New TabPage(m_Tab.Caption)
            Dim o_Strip As New ToolStrip With {
                .Dock = DockStyle.Fill,
                .GripStyle = ToolStripGripStyle.Hidden,
                .LayoutStyle = ToolStripLayoutStyle.Flow}
            For Each m_Group As MM.RibbonGroup In m_Tab.Groups
                If o_Strip.Items.Count > 0 Then o_Strip.Items.Add(New ToolStripSeparator())
                o_Strip.Items.Add(New ToolStripLabel(m_Group.DisplayName) With {.Font = New Font(o_Strip.Font, FontStyle.Bold)})
                For Each m_Control As MM.Control In m_Group.GroupControls
                    p_AddRibbonItem(o_Strip.Items, m_Control, False)
                Next
            Next
            o_Page.Controls.Add(o_Strip)
            o__RibbonTabs.TabPages.Add(o_Page)
        Next
        o__RibbonTabs.ResumeLayout()
        p_UpdateRibbonStates()
    End Sub

    Private Sub p_AddRibbonItem(ByVal o_Items As ToolStripItemCollection, ByVal m_Control As MM.Control, ByVal b_InDropDown As Boolean)
        Dim m_Command As MM.Command = m_Control.Command
        Dim s_Caption As String = f_Caption(m_Command)
        Dim o_Item As ToolStripItem
        Select Case m_Control.Kind
            Case MM.Control.ControlKind.TwoPartButton
                Dim o_Split As New RibbonSplitButton(s_Caption, f_Image(m_Command.ImagePath))
                AddHandler o_Split.ButtonClick, Sub() m_Command.RaiseClick()
                For Each m_Child As MM.Control In m_Control.Controls
                    p_AddRibbonItem(o_Split.DropDownItems, m_Child, True)
                Next
                o_Item = o_Split
            Case MM.Control.ControlKind.Checkbox
                ' The box shows only what UpdateState says; a click asks the add-in to change it.
                Dim o_Box As New CheckBox With {.Text = s_Caption, .AutoCheck = False, .AutoSize = True}
                AddHandler o_Box.Click, Sub() m_Command.RaiseClick()
                o_Item = New ToolStripControlHost(o_Box)
            Case MM.Control.ControlKind.ComboBox
                o_Items.Add(New ToolStripLabel(s_Caption))
                Dim o_Combo As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                If m_Control.Width > 0 Then o_Combo.Width = m_Control.Width
                o_Combo.Items.AddRange(m_Control.Items)
                AddHandler o_Combo.SelectedIndexChanged,
                    Sub()
                        If b__SyncingCombo Then Return
                        m_Control.CurrentSelection = o_Combo.SelectedIndex + 1
                        m_Command.RaiseClick()
                    End Sub
                o_Item = o_Combo
            Case Else
                If b_InDropDown Then
                    o_Item = New ToolStripMenuItem(s_Caption, f_Image(m_Command.ImagePath))
                Else
                    o_Item = New ToolStripButton(s_Caption, f_Image(m_Command.ImagePath))
                End If
                AddHandler o_Item.Click, Sub() m_Command.RaiseClick()
        End Select
        o_Item.ToolTipText = m_Command.Tooltip
        If TypeOf o_Item Is ToolStripButton OrElse TypeOf o_Item Is ToolStripSplitButton Then
            o_Item.TextImageRelation = TextImageRelation.ImageAboveText
        End If
        o_Items.Add(o_Item)
        l__RibbonItems.Add(New KeyValuePair(Of ToolStripItem, MM.Control)(o_Item, m_Control))
    End Sub

    ''' <summary>
    ''' Each command is asked for its state, starting from what the item shows now.
    ''' </summary>
    Private Sub p_UpdateRibbonStates()
        For Each o_Pair In l__RibbonItems
            Dim o_Item As ToolStripItem = o_Pair.Key
            Dim m_Control As MM.Control = o_Pair.Value
            Dim b_Enabled As Boolean = o_Item.Enabled
            Dim b_Checked As Boolean = f_ItemChecked(o_Item)
            m_Control.Command.RaiseUpdateState(b_Enabled, b_Checked)
            If o_Item.Enabled <> b_Enabled Then o_Item.Enabled = b_Enabled
            If TypeOf o_Item Is ToolStripButton Then
                DirectCast(o_Item, ToolStripButton).Checked = b_Checked
            ElseIf TypeOf o_Item Is ToolStripMenuItem Then
                DirectCast(o_Item, ToolStripMenuItem).Checked = b_Checked
            ElseIf TypeOf o_Item Is ToolStripControlHost AndAlso TypeOf DirectCast(o_Item, ToolStripControlHost).Control Is CheckBox Then
                DirectCast(DirectCast(o_Item, ToolStripControlHost).Control, CheckBox).Checked = b_Checked
            End If
            If TypeOf o_Item Is ToolStripComboBox Then
                p_SyncCombo(DirectCast(o_Item, ToolStripComboBox), m_Control)
            End If
        Next
    End Sub

    Private Function f_ItemChecked(ByVal o_Item As ToolStripItem) As Boolean
        If TypeOf o_Item Is ToolStripButton Then Return DirectCast(o_Item, ToolStripButton).Checked
        If TypeOf o_Item Is ToolStripMenuItem Then Return DirectCast(o_Item, ToolStripMenuItem).Checked
        If TypeOf o_Item Is ToolStripControlHost AndAlso TypeOf DirectCast(o_Item, ToolStripControlHost).Control Is CheckBox Then
            Return DirectCast(DirectCast(o_Item, ToolStripControlHost).Control, CheckBox).Checked
        End If
        Return False
    End Function

    ''' <summary>
    ''' The combo shows the control's items and its CurrentSelection (counted from 1).
    ''' </summary>
    Private Sub p_SyncCombo(ByVal o_Combo As ToolStripComboBox, ByVal m_Control As MM.Control)
        b__SyncingCombo = True
        Try
            Dim s_Items() As String = m_Control.Items
            If Not s_Items.SequenceEqual(o_Combo.Items.Cast(Of Object).Select(Function(o) CStr(o))) Then
                o_Combo.Items.Clear()
                o_Combo.Items.AddRange(s_Items)
            End If
            Dim i_Index As Integer = m_Control.CurrentSelection - 1
            If i_Index >= o_Combo.Items.Count Then i_Index = -1
            If o_Combo.SelectedIndex <> i_Index Then o_Combo.SelectedIndex = i_Index
        Finally
            b__SyncingCombo = False
        End Try
    End Sub

    ''' <summary>
    ''' A two-part button whose arrow opens its list. Mono's own split button tests a click on the
    ''' arrow against bounds that hold only on the strip's first row.
    ''' </summary>
    Private Class RibbonSplitButton
        Inherits ToolStripSplitButton

        Public Sub New(ByVal s_Caption As String, ByVal o_Image As Image)
            MyBase.New(s_Caption, o_Image)
        End Sub

        ''' <summary>
        ''' Any press outside the button part toggles the list, whatever the mouse button, and a
        ''' press while the list is open closes it; the WinForms split button opens its list only
        ''' for a left press inside its arrow bounds.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If ButtonBounds.Contains(e.Location) Then
                MyBase.OnMouseDown(e)
            ElseIf DropDown.Visible Then
                HideDropDown()
            Else
                ShowDropDown()
            End If
        End Sub

    End Class

    Private Function f_Caption(ByVal m_Command As MM.Command) As String
        Return m_Command.Caption.Replace(vbCrLf, " ").Replace(vbLf, " ")
    End Function

    ''' <summary>
    ''' The command's small image; Nothing when there is none or it cannot be read.
    ''' </summary>
    Private Function f_Image(ByVal s_Path As String) As Image
        If String.IsNullOrEmpty(s_Path) Then Return Nothing
        Dim o_Image As Image = Nothing
        If Not d__Images.TryGetValue(s_Path, o_Image) Then
            Dim s_File As String = s_Path
            If Not IO.File.Exists(s_File) Then s_File = s_Path.Replace("\"c, IO.Path.DirectorySeparatorChar)
            Try
                o_Image = Image.FromFile(s_File)
            Catch ex As Exception
                o_Image = Nothing
            End Try
            d__Images(s_Path) = o_Image
        End If
        Return o_Image
    End Function

End Class
