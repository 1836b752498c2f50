' The example host: plays the mind-mapping host's part for the add-in. It creates the stand-in
' host Application, loads the add-in by its ProgId as the host does, and shows one window.
' Start: ExampleHost.exe [map file]

Module Program

    <STAThread>
    Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' An exception from a handler of the add-in's own windows is written out and the host goes
        ' on, as with a failed command handler.
        AddHandler Application.ThreadException,
            Sub(sender, e) Console.WriteLine("Add-in window handler failed: {0}", e.Exception.ToString())
        Dim m_App As New MM.Application()
        Dim s_MapFile As String = If(args.Length > 0, args(0), "")
        Using o_Window As New HostForm(m_App, s_MapFile)
            Application.Run(o_Window)
        End Using
    End Sub

End Module
