' Stand-in for the mind-mapping host: its ribbon, with tabs, groups and the controls in them.

Namespace Mindjet.MindManager.Interop

    Public Class Ribbon

        Private ReadOnly m__Tabs As New RibbonTabs()

        Friend Sub New()
        End Sub

        Public ReadOnly Property Tabs As RibbonTabs
            Get
                Return m__Tabs
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Index in the Add methods below is the 1-based position to insert at; 0 (or a position past
    ''' the end) appends.
    ''' </summary>
    Friend Module RibbonLists

        Friend Sub p_InsertAt(Of T)(ByVal l_List As List(Of T), ByVal i_Index As Integer, ByVal o_Item As T)
            If i_Index >= 1 AndAlso i_Index <= l_List.Count Then
                l_List.Insert(i_Index - 1, o_Item)
            Else
                l_List.Add(o_Item)
            End If
        End Sub

    End Module

    Public Class RibbonTabs
        Implements IEnumerable

        Private ReadOnly l__Tabs As New List(Of RibbonTab)

        Friend Sub New()
        End Sub

        Public Function FindRibbonTabByUri(Uri As String) As RibbonTab
            Return l__Tabs.Find(Function(m_Tab) m_Tab.Uri = Uri)
        End Function

        Public Function Add(Index As Integer, Caption As String, Uri As String) As RibbonTab
            Dim m_Tab As New RibbonTab(Me, Caption, Uri)
            p_InsertAt(l__Tabs, Index, m_Tab)
            Return m_Tab
        End Function

        Friend Sub Remove(ByVal m_Tab As RibbonTab)
            l__Tabs.Remove(m_Tab)
        End Sub

        ''' <summary>
        ''' Host side: the tabs in ribbon order.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return l__Tabs.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class RibbonTab

        Private ReadOnly m__Parent As RibbonTabs
        Private ReadOnly m__Groups As New RibbonGroups()

        Friend Sub New(ByVal m_Parent As RibbonTabs, ByVal s_Caption As String, ByVal s_Uri As String)
            m__Parent = m_Parent
            Caption = s_Caption
            Uri = s_Uri
        End Sub

        Public ReadOnly Property Caption As String
        Public ReadOnly Property Uri As String

        Public ReadOnly Property Groups As RibbonGroups
            Get
                Return m__Groups
            End Get
        End Property

        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

    End Class

    Public Class RibbonGroups
        Implements IEnumerable

        Private ReadOnly l__Groups As New List(Of RibbonGroup)

        Friend Sub New()
        End Sub

        Public Function FindRibbonGroupByUri(Uri As String) As RibbonGroup
            Return l__Groups.Find(Function(m_Group) m_Group.Uri = Uri)
        End Function

        ''' <summary>
        ''' CollapsedImagePath is ignored in this stub and the group keeps no image; in the host it
        ''' names the image shown for the group when the ribbon collapses it.
        ''' </summary>
        Public Function Add(Index As Integer, Caption As String, Uri As String, CollapsedImagePath As String) As RibbonGroup
            Dim m_Group As New RibbonGroup(Me, Caption, Uri)
            p_InsertAt(l__Groups, Index, m_Group)
            Return m_Group
        End Function

        Friend Sub Remove(ByVal m_Group As RibbonGroup)
            l__Groups.Remove(m_Group)
        End Sub

        ''' <summary>
        ''' Host side: the groups in tab order.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return l__Groups.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class RibbonGroup

        Private ReadOnly m__Parent As RibbonGroups
        Private ReadOnly m__Controls As New Controls()

        Friend Sub New(ByVal m_Parent As RibbonGroups, ByVal s_Caption As String, ByVal s_Uri As String)
            m__Parent = m_Parent
            DisplayName = s_Caption
            Uri = s_Uri
        End Sub

        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Uri As String

        Public ReadOnly Property GroupControls As Controls
            Get
                Return m__Controls
            End Get
        End Property

        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

    End Class

    ''' <summary>
    ''' The controls of a ribbon group, of a two-part button's dropdown, or of a business type's
    ''' context menu.
    ''' </summary>
    Public Class Controls
        Implements IEnumerable

        Private ReadOnly l__Controls As New List(Of Control)

        Friend Sub New()
        End Sub

        Public Function AddButton(Command As Command, Index As Integer) As Control
            Return f_Add(New Control(Me, Control.ControlKind.Button, Command, 0), Index)
        End Function

        Public Function AddTwoPartButton(Command As Command, Index As Integer) As Control
            Return f_Add(New Control(Me, Control.ControlKind.TwoPartButton, Command, 0), Index)
        End Function

        Public Function AddCheckbox(Command As Command, Index As Integer) As Control
            Return f_Add(New Control(Me, Control.ControlKind.Checkbox, Command, 0), Index)
        End Function

        Public Function AddComboBoxControl(Command As Command, Width As Integer, Index As Integer) As Control
            Return f_Add(New Control(Me, Control.ControlKind.ComboBox, Command, Width), Index)
        End Function

        Private Function f_Add(ByVal m_Control As Control, ByVal i_Index As Integer) As Control
            p_InsertAt(l__Controls, i_Index, m_Control)
            Return m_Control
        End Function

        Friend Sub Remove(ByVal m_Control As Control)
            l__Controls.Remove(m_Control)
        End Sub

        ''' <summary>
        ''' Host side: the controls in display order.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return l__Controls.ToArray().GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' A ribbon or menu control showing a command. A combo box keeps its items; CurrentSelection
    ''' and FindItem count them from 1 (0 is no selection), while AddItem takes a 0-based index.
    ''' </summary>
    Public Class Control

        Public Enum ControlKind
            Button
            TwoPartButton
            Checkbox
            ComboBox
        End Enum

        Private ReadOnly m__Parent As Controls
        Private ReadOnly m__Controls As New Controls()
        Private ReadOnly l__Items As New List(Of String)

        Friend Sub New(ByVal m_Parent As Controls, ByVal e_Kind As ControlKind, ByVal m_Command As Command, ByVal i_Width As Integer)
            m__Parent = m_Parent
            Kind = e_Kind
            Command = m_Command
            Width = i_Width
        End Sub

        Public ReadOnly Property Kind As ControlKind
        Public ReadOnly Property Command As Command
        Public ReadOnly Property Width As Integer

        Public ReadOnly Property Caption As String
            Get
                Return Command.Caption
            End Get
        End Property

        ''' <summary>
        ''' The dropdown of a two-part button.
        ''' </summary>
        Public ReadOnly Property Controls As Controls
            Get
                Return m__Controls
            End Get
        End Property

        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

        Public Sub AddItem(Index As Integer, Text As String)
            If Index >= 0 AndAlso Index < l__Items.Count Then
                l__Items.Insert(Index, Text)
            Else
                l__Items.Add(Text)
            End If
        End Sub

        ''' <summary>
        ''' Host side: the combo box's items in order.
        ''' </summary>
        Public ReadOnly Property Items As String()
            Get
                Return l__Items.ToArray()
            End Get
        End Property

        ''' <summary>
        ''' DropDownHeight is only stored in this stub and changes nothing else; in the host it sets
        ''' how tall the combo box's open list is.
        ''' </summary>
        Public Property DropDownHeight As Integer

        Public Property CurrentSelection As Integer

        Public Function FindItem(Text As String) As Integer
            Return l__Items.IndexOf(Text) + 1
        End Function

    End Class

End Namespace
