' Holds the add-in's shared services and forms as single instances and hands them out through
' read-only properties. Nearly every instance is created lazily on first read, so nothing exists
' until a caller asks for it. The map collection is the exception: it is built in the constructor,
' right after the business types are set up. Destroy releases whatever was created, in a fixed
' order, and clears each field. SetProgressStatus drives one progress form through a small state
' machine kept in e__ProgressStatus; a run must begin with prg_Start and end with prg_Finished.
Imports System.IO

Friend Class clsGlobals

    ''' <summary>
    ''' Created eagerly in New rather than on demand, so the Maps property never builds one and
    ''' returns Nothing after Destroy.
    ''' </summary>
    Private o__Maps As clsMaps = Nothing

    Private o__Options As clsOptions = Nothing
    Private o__QueryEditor As frmQueryEditor = Nothing

    Private o__RMPane As clsRMPane = Nothing

    Private o__SourceDocs As clsSourceDocs

    Private o__Database As clsDatabase


    Private o__frmSplash As frmSplash = Nothing
    Private o__Shell As Shell32.Shell
    Private s__TempFolder As String = String.Empty
    Private s__AppDataFolder As String = String.Empty
    Private o__AssetDictionaries As clsAssetDictionaries = Nothing
    Private o__PerUserInit As clsPerUserInit = Nothing

    Private o__frmProgressBar As frmProgressBar = Nothing
    ''' <summary>
    ''' Starts at prg_Finished, which makes prg_Start the only status SetProgressStatus accepts
    ''' until a run has begun.
    ''' </summary>
    Private e__ProgressStatus As frmProgressBar.enumProgressStatus = frmProgressBar.enumProgressStatus.prg_Finished

    Private o__Diagnostic As clsDiagnostic = Nothing

    Friend Sub New()

        ' Business types are set up before the maps are built, and Destroy removes them again
        ' before releasing anything else.
        Call BusinessTopics.p_CreateBusinessTypes()

        o__Maps = New clsMaps

    End Sub

    ''' <summary>
    ''' Each member is released only if it was created, and then its field is cleared. Because the
    ''' lazy properties test for Nothing, reading one of them after Destroy builds a fresh instance;
    ''' Maps is the exception.
    ''' </summary>
    Friend Sub Destroy()

        Call BusinessTopics.p_DestroyBusinessTypes()

        If Not (o__SourceDocs Is Nothing) Then
            o__SourceDocs.Destroy()
            o__SourceDocs = Nothing
        End If

        If Not (o__Maps Is Nothing) Then
            o__Maps.Destroy()
            o__Maps = Nothing
        End If

        If Not (o__Database Is Nothing) Then
            o__Database.Destroy()
            o__Database = Nothing
        End If

        If Not (o__frmSplash Is Nothing) Then
            o__frmSplash.Dispose()
            o__frmSplash = Nothing
        End If


        If Not (o__RMPane Is Nothing) Then
            o__RMPane.Destroy()
            o__RMPane = Nothing
        End If

        ' The shell object is only dereferenced here, with no explicit release call.
        If Not (o__Shell Is Nothing) Then
            o__Shell = Nothing
        End If

        If Not (o__QueryEditor Is Nothing) Then
            o__QueryEditor.Dispose()
            o__QueryEditor = Nothing
        End If

        If Not (o__AssetDictionaries Is Nothing) Then
            ' A save is requested before the dictionaries are destroyed, while their data is still
            ' held.
            o__AssetDictionaries.SaveIfScheduled(True)
            o__AssetDictionaries.Destroy()
            o__AssetDictionaries = Nothing
        End If

        If Not (o__PerUserInit Is Nothing) Then
            o__PerUserInit.Destroy()
            o__PerUserInit = Nothing
        End If

        If Not (o__Options Is Nothing) Then
            o__Options.Destroy()
            o__Options = Nothing
        End If

        If Not (o__frmProgressBar Is Nothing) Then
            o__frmProgressBar.Dispose()
            o__frmProgressBar = Nothing
        End If

        If Not (o__Diagnostic Is Nothing) Then
            o__Diagnostic.Destroy()
            o__Diagnostic = Nothing
        End If


    End Sub
    Friend ReadOnly Property Shell As Shell32.Shell
        Get
            ' Created on first read and reused after that.
            If o__Shell Is Nothing Then
                o__Shell = New Shell32.Shell
            End If

            Return o__Shell

        End Get
    End Property
    ''' <summary>
    ''' Builds the path once, as the system temp path plus the short application name with a .Temp
    ''' suffix. The directory check runs on every read, so a folder deleted while the add-in is
    ''' running is recreated.
    ''' </summary>
    Friend ReadOnly Property TempFolder As String
        Get
            If s__TempFolder.Length = 0 Then
                s__TempFolder = Path.Combine(Path.GetTempPath, My.Resources.T_AppNameShort & ".Temp")
            End If

            If s__TempFolder.Length > 0 Then
                Try
                    If Not Directory.Exists(s__TempFolder) Then
                        Call Directory.CreateDirectory(s__TempFolder)
                    End If
                Catch ex As Exception
                    ' On failure the error is reported and the cached path is cleared, so this
                    ' read returns an empty string and the next read rebuilds the path and
                    ' retries.
                    Call Commons.p_HandleError("In clsGlobals.TempFolder()", "Cannot access temporary folder", ex)
                    s__TempFolder = String.Empty
                End Try
            End If

            Return s__TempFolder
        End Get
    End Property
    Friend ReadOnly Property AppDataFolder As String
        Get
            ' Resolves Documents plus the long application name once. The folder is created only
            ' on that first read; later reads return the cached path without checking that it
            ' still exists.
            If s__AppDataFolder.Length = 0 Then
                Dim sDocumentsFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
                Try
                    s__AppDataFolder = Path.GetFullPath(Path.Combine(sDocumentsFolder, My.Resources.T_AppNameLong))
                    If Not Directory.Exists(s__AppDataFolder) Then
                        Call Directory.CreateDirectory(s__AppDataFolder)
                        Call Directory.Exists(s__AppDataFolder)
                    End If
                Catch ex As Exception
                    ' If the path itself could not be built, the message shows an empty path.
                    ' Falling back to the Documents folder fills the cache, so the failure is not
                    ' retried on later reads.
                    Call Commons.p_HandleError("While creating Application data folder" & vbCrLf &
                                                     s__AppDataFolder, "Exception", ex)
                    s__AppDataFolder = sDocumentsFolder
                End Try
            End If

            Return s__AppDataFolder
        End Get
    End Property
    Friend ReadOnly Property PerUserInit As clsPerUserInit
        Get
            If o__PerUserInit Is Nothing Then
                o__PerUserInit = New clsPerUserInit
            End If
            Return o__PerUserInit
        End Get
    End Property
    Friend ReadOnly Property Options As clsOptions
        Get
            If o__Options Is Nothing Then
                o__Options = New clsOptions
            End If
            Return o__Options
        End Get
    End Property
    Friend ReadOnly Property Database As clsDatabase
        Get
            If o__Database Is Nothing Then
                o__Database = New clsDatabase
            End If

            Return o__Database
        End Get
    End Property

    Friend ReadOnly Property QueryEditor As frmQueryEditor
        Get
            If o__QueryEditor Is Nothing Then
                o__QueryEditor = New frmQueryEditor
            End If

            Return o__QueryEditor

        End Get
    End Property
    ''' <summary>
    ''' Checks without creating the collection, unlike SourceDocs, and returns False both when no
    ''' collection exists and when it is empty.
    ''' </summary>
    Friend ReadOnly Property HasSourceDocs As Boolean
        Get
            Dim bReturn As Boolean = False
            If Not (o__SourceDocs Is Nothing) Then
                bReturn = o__SourceDocs.Count > 0
            End If
            Return bReturn
        End Get
    End Property
    Friend ReadOnly Property SourceDocs As clsSourceDocs
        Get
            If o__SourceDocs Is Nothing Then
                o__SourceDocs = New clsSourceDocs
            End If

            Return o__SourceDocs
        End Get
    End Property

    Friend ReadOnly Property Maps As clsMaps
        Get
            Return o__Maps
        End Get
    End Property
    Friend ReadOnly Property frmSplash As frmSplash
        Get
            If o__frmSplash Is Nothing Then
                o__frmSplash = New frmSplash
            End If

            Return o__frmSplash
        End Get
    End Property
    ''' <summary>
    ''' Lets callers test for the pane without the RMPane property creating it.
    ''' </summary>
    Friend Function HasRMPane() As Boolean
        Return Not o__RMPane Is Nothing
    End Function
    Friend ReadOnly Property RMPane As clsRMPane
        Get
            If o__RMPane Is Nothing Then
                o__RMPane = New clsRMPane
            End If

            Return o__RMPane
        End Get
    End Property

    Friend ReadOnly Property AssetDictionaries As clsAssetDictionaries
        Get
            If o__AssetDictionaries Is Nothing Then
                o__AssetDictionaries = New clsAssetDictionaries
            End If
            Return o__AssetDictionaries
        End Get
    End Property
    ''' <summary>
    ''' Private, so the progress form is reached only through SetProgressStatus.
    ''' </summary>
    Private ReadOnly Property ProgressBar As frmProgressBar
        Get
            If o__frmProgressBar Is Nothing Then
                o__frmProgressBar = New frmProgressBar
            End If
            Return o__frmProgressBar
        End Get
    End Property
    ''' <summary>
    ''' While the state is finished, any status other than prg_Start is ignored and the state stays
    ''' prg_Finished. During a run every status is stored. prg_Finished shows Finished and hides the
    ''' form, which readies it for the next prg_Start. Example: Start, Scanning, Finished shows
    ''' Starting..., then Reading source documents..., then Finished; a Querying sent after that is
    ''' dropped.
    ''' </summary>
    Friend Sub SetProgressStatus(ByVal e_ProgressStatus As frmProgressBar.enumProgressStatus,
                         Optional ByVal s_1 As String = "",
                         Optional ByVal s_2 As String = "")

        If e__ProgressStatus = frmProgressBar.enumProgressStatus.prg_Finished Then
            'The only valid case here is that the previous process is finished, and a new one starts
            If e_ProgressStatus = frmProgressBar.enumProgressStatus.prg_Start Then
                With ProgressBar
                    Call .UpdateStatus("Starting...")
                    ' The form is shown only if it is hidden, so a form that is already visible is
                    ' not shown again.
                    If Not .Visible Then
                        Call .Show()
                        .Visible = True
                    End If
                End With
                e__ProgressStatus = frmProgressBar.enumProgressStatus.prg_Start
            End If
        Else
            ' prg_Start sent during a run has no case here, so the text stays the same, but the
            ' state is still stored as prg_Start.
            Select Case e_ProgressStatus
                Case frmProgressBar.enumProgressStatus.prg_Preparing
                    Call ProgressBar.UpdateStatus("Removing previous results...")
                Case frmProgressBar.enumProgressStatus.prg_Scanning
                    Call ProgressBar.UpdateStatus("Reading source documents...")
                Case frmProgressBar.enumProgressStatus.prg_Querying
                    Call ProgressBar.UpdateStatus("Building and querying database...")
                Case frmProgressBar.enumProgressStatus.prg_Rendering
                    Call ProgressBar.UpdateStatus("Rendering results...")
                Case frmProgressBar.enumProgressStatus.prg_Sending
                    Call ProgressBar.UpdateStatus("Sending changes to source documents...")
                Case frmProgressBar.enumProgressStatus.prg_Finished
                    Call ProgressBar.UpdateStatus("Finished")
                    Call ProgressBar.Hide()
            End Select
            e__ProgressStatus = e_ProgressStatus
        End If
    End Sub
    Friend ReadOnly Property Diagnostic As clsDiagnostic
        Get
            If o__Diagnostic Is Nothing Then
                o__Diagnostic = New clsDiagnostic
            End If
            Return o__Diagnostic
        End Get
    End Property
End Class
