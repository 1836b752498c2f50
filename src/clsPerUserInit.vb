' Copies the add-in's packaged resource files into the user's MindManager library folders and its
' application data folder, and removes them again on uninstall. Install and Uninstall first
' confirm that the Map Parts and Templates library folders exist. f_PUI_ResourcePackage then walks
' nine library directories through f_CopyToLibrary, which pairs a source subfolder under the
' package folder with a destination folder and either copies into it recursively or deletes it.
' The build stored in o_G.Options.PUIBuild marks a finished install, and every step writes to a
' shared text log that GetInitialisationLog returns.
Imports Mindjet.MindManager.Interop

Friend Class clsPerUserInit

    ' properties
    Friend ReadOnly Property SourcePackageDir() As String
        Get
            ' The result is cached in s__SourcePackageDir, but only when the folder exists; a
            ' missing folder leaves it empty, so the disk is checked again on the next call.
            If s__SourcePackageDir.Length = 0 Then
                ' The package folder is expected directly beneath the folder that
                ' f_GetAssemblyPath returns.
                Dim od_PackagePath As New IO.DirectoryInfo(IO.Path.Combine(f_GetAssemblyPath(), T_SourceSubDir))
                If od_PackagePath.Exists() Then
                    s__SourcePackageDir = od_PackagePath.FullName
                Else
                    s__SourcePackageDir = ""
                End If
                od_PackagePath = Nothing
            End If
            Return s__SourcePackageDir
        End Get
    End Property
    Friend ReadOnly Property Ready() As Boolean
        Get
            ' True only when the stored build equals the current build, so a new build makes this
            ' False until Install succeeds again.
            Return o_G.Options.PUIBuild = f_GetPUIBuild()
        End Get
    End Property
    Friend Property StatusMessage() As String
        Get
            Return s__StatusMessage
        End Get
        Set(value As String)
            ' Every status message is also written to the initialisation log, so the log ends with
            ' the outcome of the run.
            p_Log(value)
            s__StatusMessage = value
        End Set
    End Property

    ' private constants
    Private Const T_SourceSubDir As String = "Package Folder"
    Private Const T_FileMaskMapTemplate As String = "*.mmat"
    Private Const T_FileMaskMapPart As String = "*.mmmp"
    Private Const T_FileMaskMapStyle As String = "*.mmas"
    Private Const T_FileMaskMarkerList As String = "*.mmms"
    Private Const T_FileMaskAll As String = "*.*"
    Private Const T_MapFavPathValueName As String = "Path"
    Private Const T_MapFavoriteKeyNamePreamble As String = "Favorite ("
    Private Const T_MapFavoriteKeyNamePostamble As String = ")"

    ' internal constants
    Friend Const T_NoOverwritePrefix As String = "User_"

    ' private variables
    Private s__SourcePackageDir As String = ""
    ''' <summary>
    ''' Running totals shared by every f_CopyDirectory call, including recursive ones;
    ''' f_PUI_ResourcePackage resets them before each pass and logs them after an install.
    ''' </summary>
    Private i__DirectoriesChecked As Integer = 0
    Private i__DirectoriesCreated As Integer = 0
    Private i__FilesChecked As Integer = 0
    Private i__FilesCopied As Integer = 0
    Private sb_InitialisationLog As New Text.StringBuilder

    Private s__StatusMessage As String = ""

    ' methods
    Friend Sub New()
        '   do nothing
    End Sub
    ''' <summary>
    ''' Clears the log builder, so Install, Uninstall and p_Log all fail after this; it belongs
    ''' after the last use of the instance.
    ''' </summary>
    Friend Sub Destroy()
        '   destroy everything
        sb_InitialisationLog = Nothing
    End Sub
    Friend Sub Install(ByVal b_ForcedUpdate As Boolean)
        ' Each run starts a fresh log, so GetInitialisationLog shows only the latest Install or
        ' Uninstall.
        sb_InitialisationLog.Length = 0
        ' Unless forced, nothing is copied when the stored build already matches, for example when
        ' both are the same build string.
        If b_ForcedUpdate = False And o_G.Options.PUIBuild = f_GetPUIBuild() Then
            Me.StatusMessage = f_Format("Initialisation already complete for %1%", f_GetPUIBuild())
            Exit Sub
        End If
        ' The library check comes before any copying, so an incomplete MindManager setup leaves
        ' the disk untouched.
        If f_MindManagerInitComplete() = False Then
            Me.StatusMessage = f_Format(My.Resources.T_PUI_Err_Incomplete)
            Exit Sub
        End If
        If f_PUI_ResourcePackage(True, b_ForcedUpdate) = False Then
            Me.StatusMessage = f_Format(My.Resources.T_PUI_Err_Fail)
            Exit Sub
        End If
        ' The build is recorded only after every directory succeeds, so a failed install is
        ' attempted again on the next non-forced call.
        o_G.Options.PUIBuild = f_GetPUIBuild()
        Me.StatusMessage = f_Format("Initialisation for %1% completed OK", f_GetPUIBuild())
    End Sub
    Friend Sub Uninstall()
        sb_InitialisationLog.Length = 0
        ' The stored build is cleared before the checks, so Ready turns False even when the
        ' uninstall goes on to fail.
        o_G.Options.PUIBuild = String.Empty
        If Not f_MindManagerInitComplete() Then
            Me.StatusMessage = "Uninitialisation failed: Mindjet initialisation is incomplete"
            Exit Sub
        End If
        ' Passing False for installing makes every directory take the delete branch of
        ' f_CopyToLibrary.
        If Not f_PUI_ResourcePackage(False, False) Then
            Me.StatusMessage = "Uninitialisation failed: cannot uninstall Resource Package"
            Exit Sub
        End If
        p_Log("Uninstall complete")
        Me.StatusMessage = "Uninitialisation completed OK"
    End Sub
    Private Function f_MindManagerInitComplete() As Boolean
        '   make sure basic library is ok
        Dim b_OK As Boolean = False
        p_Log(f_Format("Checking for MindManager initialisation"))
        ' Only the Map Parts and Templates folders are checked, with verbose logging; both must
        ' exist for a True result.
        If f_MMDirectoryExists(MmDirectory.mmDirectoryMapParts, True) Then
            If f_MMDirectoryExists(MmDirectory.mmDirectoryTemplates, True) Then
                b_OK = True
            End If
        End If
        Return b_OK
    End Function
    Private Function f_MMDirectoryExists(ByVal e_MmDirectory As MmDirectory, ByVal b_Verbose As Boolean) As Boolean
        '   return True if the folder path for the specified MM directory exists

        Dim s_Path As String = ""
        Dim b_Result As Boolean = False
        Try
            ' Any exception from the MindManager path lookup is treated as a missing folder, and
            ' s_Path then stays empty in the failure log.
            s_Path = m_MindManager.Path(e_MmDirectory)
            If b_Verbose Then
                p_Log(f_Format("Checking for MindManager folder %1% [%2%]", e_MmDirectory.ToString, s_Path))
            End If
            If s_Path.Length > 0 Then
                b_Result = IO.Directory.Exists(s_Path)
            End If
        Catch ex As Exception
            b_Result = False
        End Try
        If Not b_Result Then
            If b_Verbose Then
                p_Log(f_Format("Checking MM Folder [%1%]: Failed to find [%2%]", e_MmDirectory.ToString, s_Path))
            End If
        End If
        Return b_Result
    End Function
    ''' <summary>
    ''' Every library directory gets the all-files mask regardless of its argument, and
    ''' f_CopyDirectory passes that mask on to its subfolders.
    ''' </summary>
    Private Function f_FileMaskByResource(ByVal e_MmDirectory As MmDirectory) As String
        '   return the file mask for resouces in the specified library subfolder
        Return T_FileMaskAll
    End Function
    ''' <summary>
    ''' Maps a library directory to its matching folder in the package by taking the last segment of
    ''' the MindManager library path; for example "...\Library\Templates\" loses its trailing
    ''' separator and becomes "Templates", so the source is "&lt;package&gt;\Templates".
    ''' </summary>
    Private Function f_SourcePackageSubDir(ByVal e_MmDirectory As MmDirectory) As String
        '   return the source package subdirectory for the specified MindManager library subdirectory

        Dim s_FolderPostamble As String = String.Empty
        Dim s_SourceSubPath As String = Me.SourcePackageDir
        Dim c_Sep As String = CStr(IO.Path.DirectorySeparatorChar)
        Dim s_Result As String = String.Empty
        Dim i_Pos As Integer
        Try
            Select Case e_MmDirectory
                ' The application directory has no library path, so its package folder is named
                ' after the application instead.
                Case MmDirectory.mmDirectoryApplication
                    s_FolderPostamble = My.Resources.T_AppNameLong
                Case Else
                    ' If the library folder is missing, the postamble stays empty and Combine
                    ' yields the package folder itself; f_DestLibrarySubDir then returns empty for
                    ' the same directory, so no copy takes place.
                    If f_MMDirectoryExists(e_MmDirectory, False) Then
                        s_FolderPostamble = m_MindManager.Path(e_MmDirectory)
                        ' The trailing separator is stripped first; otherwise LastIndexOf would
                        ' find that final separator and the segment after it would be empty.
                        If s_FolderPostamble.EndsWith(c_Sep) Then
                            s_FolderPostamble = s_FolderPostamble.Substring(0, s_FolderPostamble.Length - c_Sep.Length)
                        End If
                        i_Pos = s_FolderPostamble.LastIndexOf(c_Sep)
                        If i_Pos < 0 Then
                            p_Log(f_Format("Invalid MindManager library subdirectory path [%1%]", s_FolderPostamble))
                        Else
                            s_FolderPostamble = s_FolderPostamble.Substring(i_Pos + c_Sep.Length)
                        End If
                    End If
            End Select
            s_SourceSubPath = IO.Path.Combine(s_SourceSubPath, s_FolderPostamble)
            ' An empty result tells f_CopyToLibrary that there is nothing to install for this
            ' directory.
            If Not New IO.DirectoryInfo(s_SourceSubPath).Exists Then
                p_Log(f_Format("Source package subdirectory [%1%] not found", s_SourceSubPath))
            Else
                s_Result = s_SourceSubPath
                p_Log(f_Format("Source package subdirectory for %1% resources is [%2%]", e_MmDirectory.ToString, s_SourceSubPath))
            End If
        Catch ex As Exception
            p_Log(f_Format("Error while finding source package subdirectory:%n%%1%", ex.Message))
        End Try
        Return s_Result
    End Function
    ''' <summary>
    ''' Application files go straight into the application data folder, while library files go into
    ''' a subfolder named after the application inside each MindManager library folder.
    ''' </summary>
    Private Function f_DestLibrarySubDir(ByVal e_MmDirectory As MmDirectory, ByVal b_Verbose As Boolean) As String
        '   return the path to the specified data subfolder for this application's initialisation files
        Dim s_Result As String = String.Empty
        Select Case e_MmDirectory
            Case MmDirectory.mmDirectoryApplication
                s_Result = o_G.AppDataFolder
            Case Else
                ' An empty result for a missing library folder makes f_CopyToLibrary skip the copy
                ' and report failure.
                If f_MMDirectoryExists(e_MmDirectory, b_Verbose) Then
                    s_Result = IO.Path.Combine(m_MindManager.Path(e_MmDirectory), My.Resources.T_AppNameLong)
                End If
        End Select
        Return s_Result
    End Function
    Private Function f_PUI_ResourcePackage(ByVal b_Installing As Boolean, ByVal b_ForcedUpdate As Boolean) As Boolean
        '   *** This function supports fixed package construction ***
        '   Process all fixed-source records defined to the Resource Package
        Dim b_OK As Boolean = True
        Dim s_AppName As String = My.Resources.T_AppNameLong

        If b_OK Then
            i__DirectoriesChecked = 0
            i__DirectoriesCreated = 0
            i__FilesChecked = 0
            i__FilesCopied = 0
            ' VB's And does not short-circuit, so all nine directories are processed even after
            ' one fails, and the result is True only if every call returned True.
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryApplication, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryBackgroundImages, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryIcons, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryImages, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryMapMarkerLists, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryMapParts, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryShapes, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryStyles, b_Installing, b_ForcedUpdate)
            b_OK = b_OK And f_CopyToLibrary(MmDirectory.mmDirectoryTemplates, b_Installing, b_ForcedUpdate)
            ' Totals are logged only for a successful install; an uninstall and a failed install
            ' skip them.
            If b_Installing Then
                If b_OK Then
                    p_Log(f_Format("%1% directories checked, %2% directories created, %3% files checked, %4% files copied", i__DirectoriesChecked.ToString, i__DirectoriesCreated.ToString, i__FilesChecked.ToString, i__FilesCopied.ToString))
                Else
                    b_OK = False
                End If
            End If
        End If
        Return b_OK
    End Function
    ''' <summary>
    ''' Returns False when either folder path is empty during an install, or the destination is
    ''' empty during an uninstall, so a missing package subfolder counts as a failure in
    ''' f_PUI_ResourcePackage.
    ''' </summary>
    Private Function f_CopyToLibrary(ByVal e_MmDirectory As MmDirectory, ByVal b_Installing As Boolean, ByVal b_ForcedUpdate As Boolean) As Boolean
        '   copy files from the package source folder for the specified data directory
        Dim b_OK As Boolean = False
        Try
            Dim s_SourceSubDir As String = f_SourcePackageSubDir(e_MmDirectory)
            Dim s_DestSubDir As String = f_DestLibrarySubDir(e_MmDirectory, False)
            If b_Installing Then
                If s_SourceSubDir.Length > 0 Then
                    If s_DestSubDir.Length > 0 Then
                        b_OK = f_CopyDirectory(s_SourceSubDir, s_DestSubDir, True, f_FileMaskByResource(e_MmDirectory), b_ForcedUpdate)
                    End If
                End If
            Else
                If s_DestSubDir.Length > 0 Then
                    ' Uninstall removes the whole destination tree after asking the user; for the
                    ' application directory that tree is o_G.AppDataFolder itself.
                    b_OK = f_DeleteDirectory(s_DestSubDir, True)
                End If
            End If
        Catch ex As Exception
            p_Log(f_Format("Error while copying %1% resources to library:%n%%2%", e_MmDirectory.ToString, ex.Message))
            b_OK = False
        End Try
        Return b_OK
    End Function
    ''' <summary>
    ''' Copies the files at one level and then calls itself for each source subfolder, so the
    ''' destination tree mirrors the source; the first failure stops the loop and the recursion.
    ''' </summary>
    Private Function f_CopyDirectory(ByVal s_SourceDir As String, ByVal s_DestDir As String, ByVal b_CopySubDirs As Boolean, ByVal s_FileMask As String, ByVal b_ForcedUpdate As Boolean) As Boolean
        '   copy all files with the specified type from SourceDir to DestDir
        '   create DestDir as required
        '   overwrite existing files with newer files
        '   if b_CopySubDirs is True, performs the same copy operation on each subdirectory

        Dim b_OK As Boolean = True
        Dim b_CreatedRecipientFolder As Boolean = False
        Dim od_Source As IO.DirectoryInfo = Nothing
        Dim od_Recipient As IO.DirectoryInfo = Nothing
        Dim s_Recipient As String = ""

        p_Log(f_Format("Copying %1% files in directory [%2%] to [%3%]", s_FileMask, s_SourceDir, s_DestDir))
        Try
            od_Source = New IO.DirectoryInfo(s_SourceDir)
            od_Recipient = New IO.DirectoryInfo(s_DestDir)
        Catch ex As Exception
            p_Log(f_Format("Failed to create DirectoryInfo objects:%n%%1%", ex.Message))
            b_OK = False
        End Try

        '   make sure source folder is real
        If b_OK Then
            ' A missing source folder fails the call before any destination folder is created.
            If Not od_Source.Exists Then
                p_Log(f_Format("Source directory [%1%] does not exist", od_Source.FullName))
                b_OK = False
            End If
        End If

        '   copy files
        If b_OK Then
            Dim a_Files() As IO.FileInfo = od_Source.GetFiles(s_FileMask)
            Dim o_SourceFile As IO.FileInfo = Nothing
            Dim b_UpdateRecipient As Boolean
            Dim o_RecipientFile As IO.FileInfo = Nothing
            Dim b_CopyIt As Boolean = False

            For Each o_SourceFile In a_Files
                ' Files with the no-overwrite prefix are never replaced, not even on a forced
                ' update.
                b_UpdateRecipient = Not o_SourceFile.Name.ToUpper.StartsWith(T_NoOverwritePrefix.ToUpper)
                s_Recipient = IO.Path.Combine(od_Recipient.FullName, o_SourceFile.Name)
                i__FilesChecked += 1
                Try
                    '   Create destination directory if necessary
                    If Not b_CreatedRecipientFolder Then
                        i__DirectoriesChecked += 1
                        Try
                            If Not od_Recipient.Exists Then
                                p_Log(f_Format("Creating destination directory [%1%]", od_Recipient.FullName))
                                od_Recipient.Create()
                                i__DirectoriesCreated += 1
                            Else
                                p_Log(f_Format("Destination directory [%1%] already exists", od_Recipient.FullName))
                            End If
                        Catch ex As Exception
                            p_Log(f_Format("Cannot create destination directory [%1%]", od_Recipient.FullName))
                            b_OK = False
                        End Try
                        ' The flag is set even when creation fails, so the check runs only once
                        ' per call; b_OK is False by then and the loop exits after this file.
                        b_CreatedRecipientFolder = True
                    End If

                    If b_OK Then
                        '   decide whether to copy the file
                        b_CopyIt = False
                        If IO.File.Exists(s_Recipient) Then
                            If b_UpdateRecipient Then
                                o_RecipientFile = New IO.FileInfo(s_Recipient)
                                ' A file is replaced only when the source is newer by more than
                                ' ten seconds; a destination written at 10:00:00 and a source at
                                ' 10:00:15 differ by 15 seconds, so the file is copied, while a
                                ' 5-second difference is not.
                                If DateDiff(DateInterval.Second, o_RecipientFile.LastWriteTime, o_SourceFile.LastWriteTime) > 10 Then
                                    p_Log(f_Format("Replacing existing file [%1%] with newer version", s_Recipient))
                                    b_CopyIt = True
                                ElseIf b_ForcedUpdate Then
                                    p_Log(f_Format("Forced update of [%1%]", s_Recipient))
                                    b_CopyIt = True
                                Else
                                    p_Log(f_Format("File already exists at [%1%]", s_Recipient))
                                End If
                            Else
                                p_Log(f_Format("Overwrite permission denied for file [%1%]", s_Recipient))
                            End If
                        Else
                            b_CopyIt = True
                        End If

                        '   Copy the file
                        If b_CopyIt Then
                            p_Log(f_Format("Copying file [%1%] to [%2%]", o_SourceFile.FullName, s_Recipient))
                            ' Overwrite is allowed because the checks above have already decided
                            ' that this file should be replaced.
                            o_SourceFile.CopyTo(s_Recipient, True) ' true means force overwrite
                            i__FilesCopied += 1
                        End If
                    End If
                Catch ex As Exception
                    p_Log(f_Format("Failed to copy file [%1%] to [%2%]%n%%3%", o_SourceFile.FullName, s_Recipient, ex.Message))
                    b_OK = False
                End Try
                If Not b_OK Then Exit For
            Next

            ' Cache files are cleared only where this call handled the destination folder, and a
            ' failure is logged without changing b_OK.
            If b_CreatedRecipientFolder Then
                '   delete cache files from the recipient folder
                '   trap failures because cache file could be in use
                Try
                    Dim a_CacheFiles() As IO.FileInfo
                    a_CacheFiles = od_Recipient.GetFiles("*.cache.sql")
                    For Each o_RecipientFile In a_CacheFiles
                        p_Log(f_Format("Deleting activity cache file [%1%]", o_RecipientFile.FullName))
                        o_RecipientFile.Delete()
                    Next
                    a_CacheFiles = od_Recipient.GetFiles("*.jcache.sql")
                    For Each o_RecipientFile In a_CacheFiles
                        p_Log(f_Format("Deleting journal cache file [%1%]", o_RecipientFile.FullName))
                        o_RecipientFile.Delete()
                    Next
                Catch ex As Exception
                    ' Names the cache file that failed when one was reached, otherwise the folder.
                    p_Log(f_Format("Failed to delete cache file [%1%]%n%%2%", If(o_RecipientFile Is Nothing, od_Recipient.FullName, o_RecipientFile.FullName), ex.Message))
                End Try
            End If

            o_SourceFile = Nothing
            o_RecipientFile = Nothing
        End If

        '   Process sub-directories if required
        If b_OK And b_CopySubDirs Then
            Dim aod_Dirs() As IO.DirectoryInfo = od_Source.GetDirectories()
            Dim od_Dir As IO.DirectoryInfo
            For Each od_Dir In aod_Dirs
                '   NB - this applicaiton's source subdir never has subfolders at this level
                '        application initialisation may copy from subfolders that are several levels down
                s_Recipient = IO.Path.Combine(od_Recipient.FullName, od_Dir.Name)
                ' The recursive call receives the same mask and forced flag, and its result
                ' replaces b_OK, so one failing subtree fails the whole copy.
                b_OK = f_CopyDirectory(od_Dir.FullName, s_Recipient, b_CopySubDirs, s_FileMask, b_ForcedUpdate)
                If Not b_OK Then Exit For
            Next
            od_Dir = Nothing
        End If

        '   clean up
        od_Source = Nothing
        od_Recipient = Nothing
        Return b_OK
    End Function
    ''' <summary>
    ''' With b_AskPermission True a modal Yes/No box is shown; answering No, or a folder that does
    ''' not exist, returns False just as a failed delete does.
    ''' </summary>
    Private Function f_DeleteDirectory(ByVal s_Path As String, ByVal b_AskPermission As Boolean) As Boolean
        '   delete the specified directory and its contents
        '   true return indicates the directory, if it existed, was successfully deleted
        '   false return can mean either existing directory could not be deleted or the quest to delete it failed because it did not exist
        Dim od_Recipient As New IO.DirectoryInfo(s_Path)
        Dim b_OK As Boolean = True
        Dim b_Result As Boolean = False
        If od_Recipient.Exists Then
            If b_AskPermission Then
                b_OK = MsgBox(f_Format("Delete this directory and its contents?%n%%n%%1%", od_Recipient.FullName), vbQuestion Or vbYesNo, My.Resources.T_AppNameLong) = MsgBoxResult.Yes
            End If
            If b_OK Then
                Try
                    ' Delete(True) removes the folder together with all its files and subfolders.
                    od_Recipient.Delete(True)
                    p_Log(f_Format("Deleted entire directory [%1%]", od_Recipient.FullName))
                    b_Result = True
                Catch ex As Exception
                    p_Log(f_Format("Error while deleting folder [%1%]%n%%2%", od_Recipient.FullName, ex.Message))
                    b_Result = False
                End Try
            End If
        End If
        od_Recipient = Nothing
        Return b_Result
    End Function
    Friend Function GetInitialisationLog(ByVal b_AsHTML As Boolean) As String
        If b_AsHTML Then
            ' Wrapping the text in PRE keeps the log's line breaks when it is shown as HTML.
            Return "<PRE>" & sb_InitialisationLog.ToString & "</PRE>"
        Else
            Return sb_InitialisationLog.ToString
        End If
    End Function
    ''' <summary>
    ''' Each entry goes on its own line; the builder must still exist, so calls after Destroy fail.
    ''' </summary>
    Private Sub p_Log(ByVal s_Line As String)
        sb_InitialisationLog.AppendLine(s_Line)
    End Sub

End Class
