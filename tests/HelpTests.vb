Imports Mindjet.MindManager.Interop
Imports ResultsManager3
Imports R = ResultsManager3.My.Resources.Resources

''' <summary>Help group, About box, and the work behind the Diagnostics group.</summary>
Public Class HelpTests

    ''' <summary>
    ''' Runs the action with a harmless stand-in on PATH under the name the add-in asks the shell
    ''' to start (a page address or a program), and returns what was started: its path and arguments.
    ''' </summary>
    Private Shared Function Started(ByVal s_Name As String, ByVal a_Action As Action) As String
        ' Each call gets its own directory under the temp folder, named with a fresh GUID, so
        ' repeated or overlapping runs never share a script or a log.
        Dim s_Dir As String = Path.Combine(Path.GetTempPath(), "opener-" & Guid.NewGuid().ToString("N"))
        ' The log sits beside the directory rather than inside it, so it is never on PATH. Its
        ' appearance is the signal that something was started.
        Dim s_Log As String = s_Dir & ".log"
        Dim s_Script As String = s_Dir & "/" & String.Join("/", s_Name.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries))
        Directory.CreateDirectory(Path.GetDirectoryName(s_Script))
        ' The script appends one line to the log: "$0|$*", which is the path it was invoked as, a
        ' bar, then all its arguments joined by spaces. That line is what the function returns.
        File.WriteAllText(s_Script, "#!/bin/sh" & vbLf & "echo ""$0|$*"" >> '" & s_Log & "'" & vbLf)
        ' The script is made executable, and the wait ensures this finishes before the action can
        ' try to run it.
        Process.Start(New ProcessStartInfo("chmod", "+x """ & s_Script & """") With {.UseShellExecute = False}).WaitForExit()
        Dim s_Path As String = Environment.GetEnvironmentVariable("PATH")
        ' The directory is put ahead of the existing PATH, so a program of the same name elsewhere
        ' is not found first.
        Environment.SetEnvironmentVariable("PATH", s_Dir & ":" & s_Path)
        Try
            a_Action()
            ' The start may complete after the action returns, so this waits for the log to
            ' appear. If it never appears, the function falls through and returns "".
            Dialogs.WaitFor(Function() File.Exists(s_Log))
        Finally
            ' In Finally, so the original PATH comes back even when the action or the wait throws.
            Environment.SetEnvironmentVariable("PATH", s_Path)
        End Try
        ' Trim drops the newline that echo writes. Removing the s_Dir prefix leaves the relative
        ' name, so a started "hh.exe" with arguments "x y" yields "hh.exe|x y".
        Return If(File.Exists(s_Log), File.ReadAllText(s_Log).Trim().Replace(s_Dir & "/", ""), "")
    End Function

    Private Shared Sub AssertOpens(ByVal s_Caption As String, ByVal s_Url As String)
        Using h As New Host()
            ' The expected value ends in "|" because a page is started with no arguments. Both
            ' sides collapse "//" because Started's folder path has already lost the doubled slash
            ' that the resource address keeps.
            Assert.Equal(s_Url.Replace("//", "/") & "|", Started(s_Url, Sub() h.Click(s_Caption)).Replace("//", "/"))
        End Using
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpPage()
        UI.Run(Sub() AssertOpens(R.T_BtnHelpFileCaption, R.T_VendorHelpPage_OLY))
        ' Two different ribbon captions are both expected to open the same help page.
        UI.Run(Sub() AssertOpens(R.T_BtnHelpCaption, R.T_VendorHelpPage_OLY))
    End Sub

    <Fact>
    Public Sub PurchaseOpensThePurchasePage()
        UI.Run(Sub() AssertOpens(R.T_BtnPurchaseCaption, R.T_VendorPurchasePage_OLY))
    End Sub

    <Fact>
    Public Sub SupportOpensTheSupportPage()
        UI.Run(Sub() AssertOpens(R.T_BtnSupportCaption, R.T_VendorSupportPage_OLY))
    End Sub

    <Fact>
    Public Sub TutorialsOpensTheTutorialsPage()
        UI.Run(Sub() AssertOpens(R.T_BtnTutorialsCaption, R.T_VendorTutorialsPage_OLY))
    End Sub

    <Fact>
    Public Sub ReleaseNotesOpensTheReleaseNotesPage()
        UI.Run(Sub() AssertOpens(R.T_BtnReleaseNotesCaption, R.T_VendorReleaseNotesPage_OLY))
    End Sub

    <Fact>
    Public Sub OpenDocumentPrefersALocalFileByKind()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim s_Data As String = ConnectFunctions.o_G.AppDataFolder
                       ' An empty Guide.chm in the data folder is enough for p_OpenDocument to
                       ' find a local file and use it instead of the address.
                       File.WriteAllText(Path.Combine(s_Data, "Guide.chm"), "")
                       ' The expected line shows the chm being handed to hh.exe, with the third
                       ' argument passed as "-mapid 7" before the file path.
                       Assert.Equal("hh.exe|-mapid 7 " & Path.Combine(s_Data, "Guide.chm"),
                                    Started("hh.exe", Sub() Ribbon.p_OpenDocument("Guide.chm", "https://www.example.com/x", "7")))
                       ' A map file opens in the host on the next idle.
                       Dim o_Map As Document = h.App.Documents.Add()
                       ' The map is saved into the data folder and closed first, so its later
                       ' presence among the host's documents can only come from p_OpenDocument.
                       Dim s_Map As String = Path.Combine(s_Data, "Tour.mmap")
                       o_Map.SaveAs(s_Map)
                       o_Map.Close()
                       Ribbon.p_OpenDocument("Tour.mmap", "https://www.example.com/x")
                       ' The open is deferred to idle, so without this call the document list
                       ' would not yet contain the map.
                       h.Idle()
                       Assert.Contains(h.App.Documents.Cast(Of Document), Function(d) d.FullName = s_Map)
                       ' A missing file falls back to the page.
                       Assert.Equal("https:/www.example.com/y|", Started("https://www.example.com/y", Sub() Ribbon.p_OpenDocument("Missing.chm", "https://www.example.com/y")).Replace("//", "/"))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SystemInfoWritesTheReportPage()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim s_File As String = Path.Combine(ConnectFunctions.o_G.TempFolder, "System Info.html")
                       ' Deleting the page first means the read below proves that this click wrote
                       ' it, rather than an earlier run.
                       If File.Exists(s_File) Then File.Delete(s_File)
                       h.Click(R.T_BtnSystemInfoCaption)
                       Dim s_Html As String = File.ReadAllText(s_File)
                       Assert.Contains("System Info</h2>", s_Html)
                       Assert.Contains("Options.VendorHelpPage", s_Html)
                       Assert.Contains(ConnectFunctions.o_G.Options.DictionaryFolder, s_Html)
                       Assert.Contains(ConnectFunctions.o_G.Options.License.LicenseStatusAsString, s_Html)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheTrialStatus()
        UI.Run(Sub()
                   ' No start-up splash first: the About box reuses that form.
                   Using h As New Host(b_FirstIdle:=False)
                       ' The handler runs while the modal form is up and closes it, so the values
                       ' are captured into locals and asserted only after Click returns.
                       Dim s_Status As String = "", b_Support As Boolean, s_OK As String = ""
                       h.Dialogs.Answer(Sub(f)
                                            Dim o_Splash = CType(f, frmSplash)
                                            s_Status = o_Splash.lblLicenseStatus.Text
                                            b_Support = o_Splash.btnSupport.Visible AndAlso o_Splash.txtLicense.Visible
                                            s_OK = o_Splash.btnContinue.Text
                                            ' Clicking Continue closes the form; without it, the
                                            ' Click below would not return.
                                            o_Splash.btnContinue.PerformClick()
                                        End Sub)
                       h.Click(R.T_BtnAboutInfoCaption)
                       ' The status must read "Licence valid until", then any text, then a day
                       ' count in parentheses, ending with a full stop.
                       Assert.Matches("^Licence valid until .+ \(\d+ days left\)\.$", s_Status)
                       Assert.True(b_Support)
                       ' The Continue button carries the OK caption after Ribbon.f_CropShortcut
                       ' has processed it.
                       Assert.Equal(Ribbon.f_CropShortcut(R.T_BtnOKCaption), s_OK)
                       Assert.False(ConnectFunctions.o_G.frmSplash.Visible)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub DiagnosticDumpsListTheMapsDocumentsLinksAndPane()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim o_G = ConnectFunctions.o_G
                       ' The hyperlink gives the subscribed map a link to another map, which only
                       ' the dump with links is expected to list.
                       h.AddTask("Linked").Hyperlinks.AddHyperlink(Path.Combine(Path.GetTempPath(), "Other.mmap"))
                       Dim s_Map As String = Path.Combine(Path.GetTempPath(), "Dumped-" & Guid.NewGuid().ToString("N") & ".mmap")
                       h.Doc.SaveAs(s_Map)
                       ' The map is saved under a unique name and subscribed with dla_LoadAll; the
                       ' subscription must return an object.
                       Assert.NotNull(o_G.SourceDocs.Subscribe(o_G.Options.SessionID, s_Map, clsDocLink.enumDocLinkAction.dla_LoadAll, False))
                       Dim sb As New Text.StringBuilder
                       ' Called with False, the dump must name the subscribed map's path. Called
                       ' with True further down, it must also name the linked Other.mmap.
                       o_G.SourceDocs.Dump(sb, False)
                       Assert.Contains(s_Map, sb.ToString)
                       ' Each Clear makes the next assertion see only that one dump's output.
                       sb.Clear()
                       o_G.SourceDocs.Dump(sb, True)
                       Assert.Contains("Other.mmap", sb.ToString)
                       sb.Clear()
                       o_G.Maps.Dump(sb)
                       Assert.Contains(h.Doc.Name, sb.ToString)
                       ' Debug3 dumps only an open pane.
                       h.Select(h.Central)
                       ' The pane dump needs an open pane, hence the topic is selected and Edit is
                       ' clicked first.
                       h.Click(R.T_BtnActivityEditCaption)
                       Assert.True(o_G.HasRMPane)
                       sb.Clear()
                       o_G.RMPane.Dump(sb)
                       Assert.Contains("node(s) in Treeview control", sb.ToString)
                       ' p_DumpToHTML writes the buffer to treeview.html in TempFolder, which is
                       ' where the next line reads it back.
                       Utilities.p_DumpToHTML(sb, "treeview")
                       Assert.Contains("node(s) in Treeview control", File.ReadAllText(Path.Combine(o_G.TempFolder, "treeview.html")))
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub RepeatedPackageInstallRestoresTheFiles()
        UI.Run(Sub()
                   Using h As New Host()
                       ' The first .mmmp under the host's map-parts folder, searched recursively;
                       ' First throws if the install placed none.
                       Dim s_Part As String = Directory.GetFiles(h.App.Path(MmDirectory.mmDirectoryMapParts), "*.mmmp", SearchOption.AllDirectories).First()
                       File.Delete(s_Part)
                       ' Install(False) must leave the deleted part missing, while Install(True)
                       ' must restore it and leave PerUserInit.Ready true.
                       ConnectFunctions.o_G.PerUserInit.Install(False)
                       Assert.False(File.Exists(s_Part))
                       ConnectFunctions.o_G.PerUserInit.Install(True)
                       Assert.True(File.Exists(s_Part))
                       Assert.True(ConnectFunctions.o_G.PerUserInit.Ready)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub LoggingTogglesRecordEventsAndMapReadsUntilDumped()
        UI.Run(Sub()
                   Using h As New Host()
                       Dim d As clsDiagnostic = ConnectFunctions.o_G.Diagnostic
                       ' Earlier messages are cleared so the dump below holds only what this test
                       ' causes.
                       d.Reset()
                       d.Events = True
                       d.MapReader = True
                       ' Setting a category is itself logged, as the "Hyperlinks set to True" line
                       ' asserted below shows.
                       d.Hyperlinks = True
                       h.Select(h.AddTask("A"))
                       Dim s_Map As String = Path.Combine(Path.GetTempPath(), "Logged-" & Guid.NewGuid().ToString("N") & ".mmap")
                       h.Doc.SaveAs(s_Map)
                       ' dla_Load reads the saved map, which the MapReader category logs as
                       ' clsSourceDoc.f_LoadMap().
                       ConnectFunctions.o_G.SourceDocs.Subscribe(ConnectFunctions.o_G.Options.SessionID, s_Map, clsDocLink.enumDocLinkAction.dla_Load, False)
                       Dim sb As New Text.StringBuilder
                       d.Dump(sb)
                       Assert.Contains("clsDiagnostic.Hyperlinks set to True", sb.ToString)
                       Assert.Contains("m_EventSelectionChanged.Fire() received", sb.ToString)
                       Assert.Contains("clsSourceDoc.f_LoadMap()", sb.ToString)
                       ' Debug7 clears the log after dumping; logging goes on for newer messages.
                       d.Reset(True)
                       Assert.False(d.HasMessages)
                       h.Select(h.Central)
                       ' A new selection adds a message after the reset, which shows the
                       ' categories stayed on.
                       Assert.True(d.HasMessages)
                       d.Events = False
                       d.MapReader = False
                       d.Hyperlinks = False
                   End Using
               End Sub)
    End Sub

End Class
