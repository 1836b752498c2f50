' Stand-in for the mind-mapping host: its task panes, each showing an add-in's window given by
' its handle.

Namespace Mindjet.MindManager.Interop

    Public Class TaskPanes

        Private ReadOnly l__Panes As New List(Of TaskPane)
        Private m__ActivePane As TaskPane = Nothing

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return l__Panes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As TaskPane
            Get
                Return l__Panes(Index - 1)
            End Get
        End Property

        ''' <summary>
        ''' A new pane is shown and becomes the active one.
        ''' </summary>
        Public Function Add(hWnd As Integer, IconPath As String, Caption As String, TabCaption As String) As TaskPane
            Dim m_Pane As New TaskPane(Me, hWnd, Caption, TabCaption)
            l__Panes.Add(m_Pane)
            m_Pane.Activate()
            Return m_Pane
        End Function

        ''' <summary>
        ''' Host side: the pane in front, or Nothing.
        ''' </summary>
        Public Property ActivePane As TaskPane
            Get
                Return m__ActivePane
            End Get
            Friend Set(value As TaskPane)
                m__ActivePane = value
            End Set
        End Property

        ''' <summary>
        ''' When the active pane is hidden or deleted, another visible pane comes to the front.
        ''' </summary>
        Friend Sub p_PaneHidden(ByVal m_Pane As TaskPane)
            If m__ActivePane Is m_Pane Then m__ActivePane = l__Panes.Find(Function(m_Other) m_Other IsNot m_Pane AndAlso m_Other.Visible)
        End Sub

        Friend Sub Remove(ByVal m_Pane As TaskPane)
            l__Panes.Remove(m_Pane)
            p_PaneHidden(m_Pane)
        End Sub

    End Class

    Public Class TaskPane

        Private ReadOnly m__Parent As TaskPanes
        Private b__Visible As Boolean = False

        Friend Sub New(ByVal m_Parent As TaskPanes, ByVal i_HWnd As Integer, ByVal s_Caption As String, ByVal s_TabCaption As String)
            m__Parent = m_Parent
            hWnd = i_HWnd
            Caption = s_Caption
            TabCaption = s_TabCaption
        End Sub

        Public ReadOnly Property Caption As String
        Public ReadOnly Property TabCaption As String

        ''' <summary>
        ''' The handle of the add-in's window the pane shows.
        ''' </summary>
        Public Property hWnd As Integer

        Public Property Visible As Boolean
            Get
                Return b__Visible
            End Get
            Set(value As Boolean)
                b__Visible = value
                If value Then
                    If m__Parent.ActivePane Is Nothing Then m__Parent.ActivePane = Me
                Else
                    m__Parent.p_PaneHidden(Me)
                End If
            End Set
        End Property

        Public Sub Activate()
            b__Visible = True
            m__Parent.ActivePane = Me
        End Sub

        Public Sub Delete()
            b__Visible = False
            m__Parent.Remove(Me)
        End Sub

    End Class

End Namespace
