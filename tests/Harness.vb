Imports System.Reflection
Imports System.Threading
Imports Mindjet.MindManager.Interop

''' <summary>
''' Runs test code on one long-lived UI thread with its own message loop, since the add-in keeps
''' its forms and state in shared modules that must stay on one thread.
''' </summary>
Public Module UI

    Private o_Form As Form
    Private ReadOnly o_Ready As New ManualResetEvent(False)

    Public Sub Run(ByVal a_Action As Action)
        SyncLock o_Ready
            If o_Form Is Nothing Then
                Dim t As New Thread(Sub()
                                        o_Form = New Form With {.ShowInTaskbar = False}
                                        Dim h = o_Form.Handle
                                        o_Ready.Set()
                                        System.Windows.Forms.Application.Run()
                                    End Sub)
                t.IsBackground = True
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
                o_Ready.WaitOne()
            End If
        End SyncLock
        Dim o_Error As Exception = Nothing
        o_Form.Invoke(New MethodInvoker(Sub()
                                            Try
                                                a_Action()
                                            Catch ex As Exception
                                                o_Error = ex
                                            End Try
                                        End Sub))
        If o_Error IsNot Nothing Then Throw New Exception(o_Error.Message, o_Error)
    End Sub

    ''' <summary>The host raises a command: its state first, then the click when enabled.</summary>
    Public Function Raise(ByVal c As Command, Optional ByRef b_Checked As Boolean = False) As Boolean
        Dim b_Enabled As Boolean = True
        c.RaiseUpdateState(b_Enabled, b_Checked)
        If b_Enabled Then c.RaiseClick()
        Return b_Enabled
    End Function

    ''' <summary>The user's left click on a tree node's label.</summary>
    Public Sub ClickNode(ByVal tv As TreeView, ByVal n As TreeNode)
        Dim b As Drawing.Rectangle = n.Bounds
        GetType(System.Windows.Forms.Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tv, New Object() {New MouseEventArgs(MouseButtons.Left, 1, b.X + b.Width \ 2, b.Y + b.Height \ 2, 0)})
    End Sub

End Module

''' <summary>
''' Plays the user in front of modal windows: each modal form that opens is handed to the next
''' queued answer, or else answered with the default button result. What the windows said is kept.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly Answers As New Queue(Of Action(Of Form))
    Public DefaultAnswer As DialogResult = DialogResult.OK
    Private WithEvents o_Timer As New System.Windows.Forms.Timer With {.Interval = 40}
    Private ReadOnly l_Handled As New HashSet(Of Form)

    Public Sub New()
        o_Timer.Start()
    End Sub

    ''' <summary>Answers the next modal window with this result.</summary>
    Public Sub Answer(ByVal e_Result As DialogResult)
        Answers.Enqueue(Sub(f) Press(f, e_Result))
    End Sub

    Public Sub Answer(ByVal a_Action As Action(Of Form))
        Answers.Enqueue(a_Action)
    End Sub

    Public Shared Function TextOf(ByVal o_Form As Form) As String
        Dim fi = o_Form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If fi IsNot Nothing Then Return o_Form.Text & ": " & CStr(fi.GetValue(o_Form))
        Return o_Form.Text
    End Function

    ''' <summary>Clicks the button that gives this result, as a user would.</summary>
    Public Shared Sub Press(ByVal o_Form As Form, ByVal e_Result As DialogResult)
        ' By the caption first: Mono's Yes/No/Cancel box gives its No button the Cancel result.
        For Each b As Button In Buttons(o_Form)
            If b.Text.Replace("&", "") = e_Result.ToString() AndAlso b.Visible Then b.PerformClick() : Return
        Next
        For Each b As Button In Buttons(o_Form)
            If b.DialogResult = e_Result AndAlso b.Visible Then b.PerformClick() : Return
        Next
        o_Form.DialogResult = e_Result
    End Sub

    Public Shared Function Buttons(ByVal o_Parent As System.Windows.Forms.Control) As List(Of Button)
        Dim l As New List(Of Button)
        For Each c As System.Windows.Forms.Control In o_Parent.Controls
            If TypeOf c Is Button Then l.Add(CType(c, Button))
            l.AddRange(Buttons(c))
        Next
        Return l
    End Function

    Private Sub o_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles o_Timer.Tick
        Dim l_Open = System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList()
        ' A form that closed may be shown again: it is answered again then.
        l_Handled.RemoveWhere(Function(f) Not f.Visible OrElse Not l_Open.Contains(f))
        For Each f As Form In l_Open
            If f.Modal AndAlso f.Visible AndAlso Not l_Handled.Contains(f) Then
                l_Handled.Add(f)
                Seen.Add(TextOf(f))
                Dim a_Answer As Action(Of Form) = If(Answers.Count > 0, Answers.Dequeue(), Sub(x) Press(x, DefaultAnswer))
                ' Posted, so that the timer goes on answering a window the answer itself opens.
                f.BeginInvoke(New MethodInvoker(Sub() a_Answer(f)))
                Return
            End If
        Next
    End Sub

    ''' <summary>Pumps messages until the condition holds or the time runs out.</summary>
    Public Shared Function WaitFor(ByVal f_Condition As Func(Of Boolean), Optional ByVal i_Ms As Integer = 5000) As Boolean
        Dim t As Date = Now.AddMilliseconds(i_Ms)
        Do Until f_Condition() OrElse Now > t
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return f_Condition()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        o_Timer.Stop()
        o_Timer.Dispose()
    End Sub
End Class

''' <summary>
''' The host's part for a test: the stand-in application, the add-in connected to it as the host
''' connects it, a map with topics, and the host's ways to raise commands and events.
''' </summary>
Public Class Host
    Implements IDisposable

    Public ReadOnly App As New Mindjet.MindManager.Interop.Application()
    Public ReadOnly AddIn As ResultsManager3.Connect
    Public ReadOnly Dialogs As New Dialogs()
    Public Doc As Document
    Public Central As Topic

    ''' <summary>Connects the add-in; with a map, opens a new one with a central topic.</summary>
    Public Sub New(Optional ByVal b_WithMap As Boolean = True, Optional ByVal b_FirstIdle As Boolean = True)
        If b_WithMap Then
            Doc = App.Documents.Add()
            Central = Doc.CentralTopic
            Central.Text = "Central"
        End If
        AddIn = CType(CreateObject("ResultsManager3.Connect"), ResultsManager3.Connect)
        Dim a As System.Array = New Object() {}
        AddIn.OnConnection(App, Extensibility.ext_ConnectMode.ext_cm_AfterStartup, AddIn, a)
        AddIn.OnStartupComplete(a)
        If b_FirstIdle Then Idle()
    End Sub

    ''' <summary>The host's message loop goes idle.</summary>
    Public Sub Idle()
        App.RaiseHostEvent(MmEventFlag.mmEventFlagIdle, MmEventTime.mmEventTimeAfter, Nothing)
    End Sub

    ''' <summary>Adds a task topic under a parent (the central topic by default).</summary>
    Public Function AddTask(ByVal s_Text As String, Optional ByVal m_Parent As Topic = Nothing, Optional ByVal i_Complete As Integer = 0) As Topic
        Dim t As Topic = If(m_Parent, Central).AddSubTopic(s_Text)
        t.Task.Complete = i_Complete
        Return t
    End Function

    ''' <summary>The command whose caption is the given resource text, as formatted by the add-in.</summary>
    Public Function Cmd(ByVal s_Caption As String) As Command
        Dim s As String = ResultsManager3.Commons.f_Format(s_Caption)
        ' The ribbon's commands first: a context-menu command may carry the same caption.
        Dim l As New List(Of Command)
        For Each t As RibbonTab In App.Ribbon.Tabs
            For Each g As RibbonGroup In t.Groups
                For Each o As Mindjet.MindManager.Interop.Control In g.GroupControls
                    l.Add(o.Command)
                Next
            Next
        Next
        l.AddRange(App.Commands.Cast(Of Command))
        For Each c As Command In l.Where(Function(x) x IsNot Nothing)
            If c.Caption = s OrElse ResultsManager3.Ribbon.f_CropShortcut(c.Caption) = ResultsManager3.Ribbon.f_CropShortcut(s) Then Return c
        Next
        Throw New Exception("No command " & s)
    End Function

    ''' <summary>Clicks a command as the host does, after asking its state as the host does.</summary>
    Public Function Click(ByVal s_Caption As String) As Boolean
        Return Raise(Cmd(s_Caption))
    End Function

    ''' <summary>The add-in's window inside the host's active task pane.</summary>
    Friend Function Pane() As ResultsManager3.frmRMPane
        Return CType(System.Windows.Forms.Control.FromHandle(New IntPtr(App.TaskPanes.ActivePane.hWnd)), ResultsManager3.frmRMPane)
    End Function

    Public Function Checked(ByVal s_Caption As String) As Boolean
        Dim b_Enabled As Boolean = True, b_Checked As Boolean = False
        Cmd(s_Caption).RaiseUpdateState(b_Enabled, b_Checked)
        Return b_Checked
    End Function

    Public Function Enabled(ByVal s_Caption As String) As Boolean
        Dim b_Enabled As Boolean = True, b_Checked As Boolean = False
        Cmd(s_Caption).RaiseUpdateState(b_Enabled, b_Checked)
        Return b_Enabled
    End Function

    ''' <summary>Selects one topic as the user does in the map.</summary>
    Public Sub [Select](ByVal m_Topic As Topic)
        m_Topic.SelectOnly()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim a As System.Array = New Object() {}
        Try
            AddIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, a)
        Finally
            For Each d As Document In App.Documents.Cast(Of Document).ToList()
                d.Close()
            Next
            Dialogs.Dispose()
        End Try
    End Sub
End Class
