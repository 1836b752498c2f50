' Stand-in for the mind-mapping host: its command registry and the commands add-ins create.

Namespace Mindjet.MindManager.Interop

    Public Class Commands
        Implements IEnumerable

        Private ReadOnly l__Commands As New List(Of Command)

        Friend Sub New()
        End Sub

        Public Function Add(ProgId As String, Name As String) As Command
            Dim m_Command As New Command(Name)
            l__Commands.Add(m_Command)
            Return m_Command
        End Function

        ''' <summary>
        ''' Host side: the commands in the order they were added.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return l__Commands.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class Command

        Private ReadOnly l__DynamicMenus As New List(Of MmDynamicMenu)

        Public Event Click()
        Public Event UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean)

        Friend Sub New(ByVal s_Name As String)
            Name = s_Name
        End Sub

        ''' <summary>
        ''' Host side: the name the add-in gave the command.
        ''' </summary>
        Public ReadOnly Property Name As String
        Public Property Caption As String = ""
        Public Property Tooltip As String = ""
        Public Property ImagePath As String = ""
        Public Property LargeImagePath As String = ""
        Public Property IsUndoable As Boolean
        Public Property UndoCaption As String = ""

        Public Sub SetDynamicMenu(Menu As MmDynamicMenu, Optional Flag As Boolean = False)
            If Not l__DynamicMenus.Contains(Menu) Then
                l__DynamicMenus.Add(Menu)
            End If
        End Sub

        ''' <summary>
        ''' Host side: whether SetDynamicMenu put the command on that menu.
        ''' </summary>
        Public ReadOnly Property IsOnDynamicMenu(Menu As MmDynamicMenu) As Boolean
            Get
                Return l__DynamicMenus.Contains(Menu)
            End Get
        End Property

        ''' <summary>
        ''' Host side: the user chose the command. Each handler is called on its own; one that
        ''' throws is reported on the console.
        ''' </summary>
        Public Sub RaiseClick()
            If ClickEvent Is Nothing Then Return
            For Each d_Handler As ClickEventHandler In ClickEvent.GetInvocationList()
                Try
                    d_Handler.Invoke()
                Catch ex As Exception
                    p_ReportHandlerError("Click of " & Name, ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Host side: asks the add-in for the state of the command's controls. Enabled and
        ''' Checked go in with the host's current values and come back as the handlers left them.
        ''' </summary>
        Public Sub RaiseUpdateState(ByRef Enabled As Boolean, ByRef Checked As Boolean)
            If UpdateStateEvent Is Nothing Then Return
            For Each d_Handler As UpdateStateEventHandler In UpdateStateEvent.GetInvocationList()
                Try
                    d_Handler.Invoke(Enabled, Checked)
                Catch ex As Exception
                    p_ReportHandlerError("UpdateState of " & Name, ex)
                End Try
            Next
        End Sub

    End Class

End Namespace
