' The example host's one window: the add-in's ribbon tab, the active map as a tree of topics,
' the task pane area, a File menu and Tools > Options.

Partial Class HostForm
    Inherits Form

    ''' <summary>
    ''' Only the add-in with this one ProgId is created and connected, whatever other add-ins are
    ''' registered.
    ''' </summary>
    Private Const T_ProgId As String = "ResultsManager3.Connect"

    Private ReadOnly m__App As MM.Application
    Private ReadOnly s__StartMap As String
    Private o__AddIn As Extensibility.IDTExtensibility2 = Nothing

    Private ReadOnly o__Menu As New MenuStrip()
    Private ReadOnly o__RibbonTabs As New TabControl()
    Private ReadOnly o__Split As New SplitContainer()
    Private ReadOnly o__Tree As New TreeView()
    Private ReadOnly o__PaneTabs As New TabControl()
    Private ReadOnly o__UpdateTimer As New Timer()

    ''' <summary>
    ''' The host's own sinks: any document or topic change marks the tree for a rebuild at idle.
    ''' </summary>
    Private WithEvents m__MapChanged As MM.[Event]
    Private WithEvents m__SelectionChanged As MM.[Event]

    Public Sub New(ByVal m_App As MM.Application, ByVal s_StartMap As String)
        m__App = m_App
        s__StartMap = s_StartMap
        Text = "Example host"
        Size = New Size(1200, 800)

        Dim o_File As New ToolStripMenuItem("&File")
        o_File.DropDownItems.Add("&New", Nothing, AddressOf p_FileNew)
        o_File.DropDownItems.Add("&Open...", Nothing, AddressOf p_FileOpen)
        o_File.DropDownItems.Add("&Save", Nothing, AddressOf p_FileSave)
        o_File.DropDownItems.Add("Save &As...", Nothing, AddressOf p_FileSaveAs)
        o_File.DropDownItems.Add("&Close", Nothing, AddressOf p_FileClose)
        Dim o_Tools As New ToolStripMenuItem("&Tools")
        o_Tools.DropDownItems.Add("&Options...", Nothing, AddressOf p_ToolsOptions)
        o__Menu.Items.Add(o_File)
        o__Menu.Items.Add(o_Tools)

        o__RibbonTabs.Dock = DockStyle.Top
        o__RibbonTabs.Height = 150

        o__Split.Dock = DockStyle.Fill
        o__Tree.Dock = DockStyle.Fill
        o__Tree.HideSelection = False
        o__Tree.LabelEdit = True
        o__PaneTabs.Dock = DockStyle.Fill
        o__Split.Panel1.Controls.Add(o__Tree)
        o__Split.Panel2.Controls.Add(o__PaneTabs)
        o__Split.Panel2Collapsed = True

        Controls.Add(o__Split)
        Controls.Add(o__RibbonTabs)
        Controls.Add(o__Menu)
        MainMenuStrip = o__Menu

        AddHandler o__Tree.BeforeSelect, AddressOf p_Tree_BeforeSelect
        AddHandler o__Tree.AfterSelect, AddressOf p_Tree_AfterSelect
        AddHandler o__Tree.AfterLabelEdit, AddressOf p_Tree_AfterLabelEdit
        AddHandler o__Tree.NodeMouseClick, AddressOf p_Tree_NodeMouseClick
        AddHandler o__PaneTabs.SelectedIndexChanged, AddressOf p_PaneTabs_SelectedIndexChanged

        o__UpdateTimer.Interval = 300
        AddHandler o__UpdateTimer.Tick, AddressOf p_UpdateTimer_Tick
    End Sub

#Region "Start and shut down"

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim i_Changes As Integer = MM.MmEventFlag.mmEventFlagDocumentActivated Or MM.MmEventFlag.mmEventFlagDocumentClosed Or
            MM.MmEventFlag.mmEventFlagObjectAdded Or MM.MmEventFlag.mmEventFlagObjectDeleted Or MM.MmEventFlag.mmEventFlagObjectModified
        m__MapChanged = m__App.Events.AddDocumentEvent(EventFlag:=i_Changes, BeforeEvent:=True, AfterEvent:=True)
        m__SelectionChanged = m__App.Events.AddDocumentEvent(EventFlag:=MM.MmEventFlag.mmEventFlagDocumentSelectionChanged, BeforeEvent:=False, AfterEvent:=True)

        p_ConnectAddIn()
        p_BuildRibbon()
        If s__StartMap.Length > 0 Then
            Try
                m__App.Documents.Open(s__StartMap)
            Catch ex As Exception
                Console.WriteLine("Cannot open {0}: {1}", s__StartMap, ex.ToString())
            End Try
        End If
        If o__AddIn IsNot Nothing Then
            Dim a_Custom As Array = New Object() {}
            Try
                o__AddIn.OnStartupComplete(a_Custom)
            Catch ex As Exception
                Console.WriteLine("OnStartupComplete failed: {0}", ex.ToString())
            End Try
        End If
        p_RebuildTree()
        AddHandler Application.Idle, AddressOf p_Application_Idle
        o__UpdateTimer.Start()
    End Sub

    ''' <summary>
    ''' The add-in is created by its ProgId, as the host creates a registered COM add-in, and
    ''' connected at host start.
    ''' </summary>
    Private Sub p_ConnectAddIn()
        Try
            o__AddIn = DirectCast(CreateObject(T_ProgId), Extensibility.IDTExtensibility2)
        Catch ex As Exception
            Console.WriteLine("Cannot create the add-in {0}: {1}", T_ProgId, ex.ToString())
            Return
        End Try
        Dim a_Custom As Array = New Object() {}
        Try
            ' Nothing is passed as the add-in instance argument, where an IDTExtensibility2 host
            ' passes an object for the add-in, so an add-in that reads that argument gets Nothing
            ' here.
            o__AddIn.OnConnection(m__App, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, a_Custom)
        Catch ex As Exception
            Console.WriteLine("OnConnection failed: {0}", ex.ToString())
        End Try
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        RemoveHandler Application.Idle, AddressOf p_Application_Idle
        o__UpdateTimer.Stop()
        If o__AddIn IsNot Nothing Then
            Dim a_Custom As Array = New Object() {}
            Try
                o__AddIn.OnBeginShutdown(a_Custom)
            Catch ex As Exception
                Console.WriteLine("OnBeginShutdown failed: {0}", ex.ToString())
            End Try
            Try
                o__AddIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, a_Custom)
            Catch ex As Exception
                Console.WriteLine("OnDisconnection failed: {0}", ex.ToString())
            End Try
            o__AddIn = Nothing
        End If
        p_DetachPaneWindows()
        MyBase.OnFormClosing(e)
    End Sub

#End Region

#Region "Idle"

    ''' <summary>
    ''' The message loop went idle: the host raises its idle event, then brings the tree up to
    ''' date with what changed.
    ''' </summary>
    Private Sub p_Application_Idle(ByVal sender As Object, ByVal e As EventArgs)
        m__App.RaiseHostEvent(MM.MmEventFlag.mmEventFlagIdle, MM.MmEventTime.mmEventTimeAfter, Nothing)
        If b__TreeChanged Then
            p_RebuildTree()
        ElseIf b__SelectionChanged Then
            p_ShowSelection()
        End If
    End Sub

    ''' <summary>
    ''' The ribbon's states and the task panes follow the add-in a few times a second.
    ''' </summary>
    Private Sub p_UpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        If f_RibbonLayout() <> s__RibbonLayout Then p_BuildRibbon()
        p_UpdateRibbonStates()
        p_SyncTaskPanes()
    End Sub

    Private Sub m__MapChanged_Fire(ByVal eventFlag As Integer, ByVal time As MM.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m__MapChanged.Fire
        b__TreeChanged = True
    End Sub

    Private Sub m__SelectionChanged_Fire(ByVal eventFlag As Integer, ByVal time As MM.MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m__SelectionChanged.Fire
        b__SelectionChanged = True
    End Sub

#End Region

#Region "File menu"

    Private Sub p_FileNew(ByVal sender As Object, ByVal e As EventArgs)
        m__App.Documents.Add()
    End Sub

    Private Sub p_FileOpen(ByVal sender As Object, ByVal e As EventArgs)
        Using o_Dialog As New OpenFileDialog()
            o_Dialog.Filter = "Maps (*.mmap)|*.mmap|All files (*.*)|*.*"
            If o_Dialog.ShowDialog(Me) = DialogResult.OK Then
                Try
                    m__App.Documents.Open(o_Dialog.FileName)
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, "Open", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    Private Sub p_FileSave(ByVal sender As Object, ByVal e As EventArgs)
        Dim m_Document As MM.Document = m__App.ActiveDocument
        If m_Document Is Nothing Then Return
        If m_Document.FullName = m_Document.Name Then
            p_FileSaveAs(sender, e)
        Else
            p_Save(m_Document, "")
        End If
    End Sub

    Private Sub p_FileSaveAs(ByVal sender As Object, ByVal e As EventArgs)
        Dim m_Document As MM.Document = m__App.ActiveDocument
        If m_Document Is Nothing Then Return
        Using o_Dialog As New SaveFileDialog()
            o_Dialog.Filter = "Maps (*.mmap)|*.mmap"
            o_Dialog.FileName = m_Document.Name
            If o_Dialog.ShowDialog(Me) = DialogResult.OK Then
                p_Save(m_Document, o_Dialog.FileName)
            End If
        End Using
    End Sub

    Private Sub p_Save(ByVal m_Document As MM.Document, ByVal s_FileName As String)
        Try
            If s_FileName.Length = 0 Then
                m_Document.Save()
            Else
                m_Document.SaveAs(s_FileName)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Save", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        p_ShowTitle()
    End Sub

    Private Sub p_FileClose(ByVal sender As Object, ByVal e As EventArgs)
        Dim m_Document As MM.Document = m__App.ActiveDocument
        If m_Document IsNot Nothing Then m_Document.Close()
    End Sub

#End Region

#Region "Tools > Options"

    ''' <summary>
    ''' The host's Options dialog shows one page per option pane. Every pane is asked to fill its
    ''' window; OK asks each to validate and, when all are valid, to submit.
    ''' </summary>
    Private Sub p_ToolsOptions(ByVal sender As Object, ByVal e As EventArgs)
        Dim l_Panes As New List(Of MM.OptionPane)
        For Each m_Pane As MM.OptionPane In m__App.OptionPanes
            l_Panes.Add(m_Pane)
        Next
        Dim l_Windows As New List(Of Control)
        Using o_Dialog As New Form()
            o_Dialog.Text = "Options"
            o_Dialog.Size = New Size(720, 560)
            o_Dialog.StartPosition = FormStartPosition.CenterParent
            Dim o_Pages As New TabControl With {.Dock = DockStyle.Fill}
            Dim o_Buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim o_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
            Dim o_OK As New Button With {.Text = "OK"}
            o_Buttons.Controls.Add(o_Cancel)
            o_Buttons.Controls.Add(o_OK)
            o_Dialog.Controls.Add(o_Pages)
            o_Dialog.Controls.Add(o_Buttons)
            o_Dialog.AcceptButton = o_OK
            o_Dialog.CancelButton = o_Cancel
            For Each m_Pane As MM.OptionPane In l_Panes
                Dim o_Page As New TabPage(m_Pane.Caption)
                Dim o_Window As Control = f_WindowOf(m_Pane.hWnd)
                If o_Window IsNot Nothing Then
                    p_Embed(o_Window, o_Page)
                    l_Windows.Add(o_Window)
                End If
                o_Pages.TabPages.Add(o_Page)
                m_Pane.RaiseInitializeData()
            Next
            AddHandler o_OK.Click,
                Sub()
                    For Each m_Pane As MM.OptionPane In l_Panes
                        If Not m_Pane.RaiseValidateData() Then Return
                    Next
                    For Each m_Pane As MM.OptionPane In l_Panes
                        m_Pane.RaiseSubmit()
                    Next
                    o_Dialog.DialogResult = DialogResult.OK
                End Sub
            ' Mono disables every other form while a dialog is modal, the add-in's embedded ones too.
            AddHandler o_Dialog.Shown,
                Sub()
                    For Each o_Window As Control In l_Windows
                        o_Window.Enabled = False
                        o_Window.Enabled = True
                    Next
                End Sub
            o_Dialog.ShowDialog(Me)
            ' The windows belong to the add-in: they leave the dialog before it is disposed.
            For Each o_Window As Control In l_Windows
                p_Detach(o_Window)
            Next
        End Using
    End Sub

#End Region

#Region "Hosting an add-in's window"

    Private ReadOnly d__Windows As New Dictionary(Of Integer, Control)

    ''' <summary>
    ''' The add-in's window for a handle it gave. The control is kept, because showing a form
    ''' inside the host gives it a new handle.
    ''' </summary>
    Private Function f_WindowOf(ByVal i_HWnd As Integer) As Control
        Dim o_Window As Control = Nothing
        If Not d__Windows.TryGetValue(i_HWnd, o_Window) OrElse o_Window.IsDisposed Then
            o_Window = Control.FromHandle(New IntPtr(i_HWnd))
            If o_Window IsNot Nothing Then d__Windows(i_HWnd) = o_Window
        End If
        Return o_Window
    End Function

    ''' <summary>
    ''' Shows an add-in's window (found by its handle) inside a host control.
    ''' </summary>
    Private Sub p_Embed(ByVal o_Window As Control, ByVal o_Parent As Control)
        If o_Window.Parent Is o_Parent Then Return
        Dim o_Form As Form = TryCast(o_Window, Form)
        If o_Form IsNot Nothing Then
            o_Form.TopLevel = False
            o_Form.FormBorderStyle = FormBorderStyle.None
        End If
        o_Window.Dock = DockStyle.Fill
        o_Parent.Controls.Add(o_Window)
        o_Window.Show()
    End Sub

    Private Sub p_Detach(ByVal o_Window As Control)
        If o_Window.Parent IsNot Nothing Then
            o_Window.Hide()
            o_Window.Parent.Controls.Remove(o_Window)
        End If
    End Sub

#End Region

End Class
