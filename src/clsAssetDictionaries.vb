''' <summary>
''' Keeps up to three lazily created asset-name dictionaries (resources, contexts, areas), each
''' stored as one text file in the configured dictionary folder. Item creates a dictionary on first
''' request, which loads its file. When AccumulateAssets is set, it also asks the maps to import
''' their assets into it. Changes bump a per-dictionary revision counter, and SaveIfScheduled writes
''' back only dictionaries that already exist and have unsaved revisions. Discard drops them all, so
''' the next Item call reloads from disk.
''' </summary>
Friend Class clsAssetDictionaries

#Region "Enumeration"
    Friend Enum enumAssetDictionaryType As Integer
        adt_Resources = 0
        adt_Contexts = 1
        adt_Areas = 2
    End Enum

#End Region 'Enumeration

#Region "Constructor and Destructor"

    Friend Sub New()
    End Sub

    Friend Sub Destroy()
        Discard()
    End Sub

    ''' <summary>
    ''' Each dictionary is destroyed and released, and the save flag is cleared, so pending unsaved
    ''' changes are abandoned.
    ''' </summary>
    Friend Sub Discard()
        If o__ResourcesDictionary IsNot Nothing Then
            o__ResourcesDictionary.Destroy()
            o__ResourcesDictionary = Nothing
        End If
        If o__ContextsDictionary IsNot Nothing Then
            o__ContextsDictionary.Destroy()
            o__ContextsDictionary = Nothing
        End If
        If o__AreasDictionary IsNot Nothing Then
            o__AreasDictionary.Destroy()
            o__AreasDictionary = Nothing
        End If
        ScheduleForSave = False
    End Sub

#End Region 'Constructor and Destructor

#Region "Helper Functions"
    ''' <summary>
    ''' Unlike Item, this only reports whether a dictionary already exists and never creates or
    ''' loads one.
    ''' </summary>
    Default Friend ReadOnly Property Has(ByVal e_Type As enumAssetDictionaryType) As Boolean
        Get
            Dim b_Returned As Boolean = False
            Select Case e_Type
                Case enumAssetDictionaryType.adt_Resources
                    b_Returned = o__ResourcesDictionary IsNot Nothing
                Case enumAssetDictionaryType.adt_Contexts
                    b_Returned = o__ContextsDictionary IsNot Nothing
                Case enumAssetDictionaryType.adt_Areas
                    b_Returned = o__AreasDictionary IsNot Nothing
            End Select
            Return b_Returned
        End Get
    End Property

    ''' <summary>
    ''' Creates the requested dictionary on first access; its constructor reads the file from disk.
    ''' The field is assigned before the map import runs, so any call back into Item during the
    ''' import reuses this instance rather than creating another. An unknown type returns Nothing.
    ''' </summary>
    Friend ReadOnly Property Item(ByVal e_Type As enumAssetDictionaryType) As clsAssetDictionary
        Get
            Dim o_Returned As clsAssetDictionary = Nothing
            Select Case e_Type
                Case enumAssetDictionaryType.adt_Resources
                    If o__ResourcesDictionary Is Nothing Then
                        o__ResourcesDictionary = New clsAssetDictionary(e_Type)
                        If o_G.Options.AccumulateAssets Then
                            o_G.Maps.ImportResources()
                        End If
                    End If
                    o_Returned = o__ResourcesDictionary

                Case enumAssetDictionaryType.adt_Contexts
                    If o__ContextsDictionary Is Nothing Then
                        o__ContextsDictionary = New clsAssetDictionary(e_Type)
                        If o_G.Options.AccumulateAssets Then
                            o_G.Maps.ImportContexts()
                        End If
                    End If
                    o_Returned = o__ContextsDictionary

                Case enumAssetDictionaryType.adt_Areas
                    If o__AreasDictionary Is Nothing Then
                        o__AreasDictionary = New clsAssetDictionary(e_Type)
                        If o_G.Options.AccumulateAssets Then
                            o_G.Maps.ImportAreas()
                        End If
                    End If
                    o_Returned = o__AreasDictionary
            End Select
            Return o_Returned
        End Get
    End Property

    Friend WriteOnly Property ScheduleForSave() As Boolean
        Set(ByVal value As Boolean)
            b__ScheduleForSave = value
        End Set
    End Property

    ''' <summary>
    ''' The condition reduces to ScheduleForSave Or b_ForceSave. Nothing is written and the flag
    ''' stays set when no dictionary folder is configured, so a later call can still save.
    ''' </summary>
    Friend Sub SaveIfScheduled(Optional ByVal b_ForceSave As Boolean = False)
        If Not (Not (b__ScheduleForSave) And Not (b_ForceSave)) Then
            If o_G.Options.HasDictionaryFolder Then
                ' Has is checked first so saving never creates and loads a dictionary that was
                ' never used.
                If Has(enumAssetDictionaryType.adt_Resources) Then
                    Item(enumAssetDictionaryType.adt_Resources).SaveToDisk()
                End If
                If Has(enumAssetDictionaryType.adt_Contexts) Then
                    Item(enumAssetDictionaryType.adt_Contexts).SaveToDisk()
                End If
                If Has(enumAssetDictionaryType.adt_Areas) Then
                    Item(enumAssetDictionaryType.adt_Areas).SaveToDisk()
                End If
                ScheduleForSave = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each Item call creates and loads a missing dictionary. Because And does not short-circuit,
    ''' all three copies are attempted even after one fails, and the result is True only if all
    ''' three succeed.
    ''' </summary>
    Friend Function CopyTo(ByVal s_DestFolder As String) As Boolean
        Dim b_Returned As Boolean = False
        If System.IO.Directory.Exists(s_DestFolder) Then
            b_Returned = True
            b_Returned = b_Returned And Item(enumAssetDictionaryType.adt_Resources).CopyTo(s_DestFolder)
            b_Returned = b_Returned And Item(enumAssetDictionaryType.adt_Contexts).CopyTo(s_DestFolder)
            b_Returned = b_Returned And Item(enumAssetDictionaryType.adt_Areas).CopyTo(s_DestFolder)
        End If
        Return b_Returned
    End Function

#End Region 'Helper Functions

#Region "Private"
    Private b__ScheduleForSave As Boolean = False
    Private o__ResourcesDictionary As clsAssetDictionary = Nothing
    Private o__ContextsDictionary As clsAssetDictionary = Nothing
    Private o__AreasDictionary As clsAssetDictionary = Nothing
#End Region 'Private

End Class

''' <summary>
''' Holds one set of asset names in insertion order, with a parallel list of hash codes of the
''' upper-cased names used for case-insensitive lookups.
''' </summary>
Friend Class clsAssetDictionary
    Private Const T_DictionaryFileExtension As String = ".txt"

#Region "Private Fields"
    Private e__Type As clsAssetDictionaries.enumAssetDictionaryType
    Private s__Caption As String = String.Empty
    Private o__Names As New List(Of String)
    Private o__Hashes As New List(Of Integer)
    ''' <summary>
    ''' Incremented on every change; comparing it with i__SaveRevision tells SaveToDisk whether the
    ''' file is out of date.
    ''' </summary>
    Private i__Revision As Integer = 0
    Private i__SaveRevision As Integer = 0
    Private s__FileName As String = String.Empty
#End Region 'Private Fields

#Region "Constructor and Destructor"
    Friend Sub New(ByVal e_AssetType As clsAssetDictionaries.enumAssetDictionaryType)
        e__Type = e_AssetType
        LoadFromDisk()
    End Sub

    Friend Sub Destroy()
        o__Names.Clear()
        o__Names = Nothing
        o__Hashes.Clear()
        o__Hashes = Nothing
    End Sub

#End Region 'Constructor and Destructor

#Region "Accessors"
    ''' <summary>
    ''' Computed once from the dictionary type and cached; it also determines FileName, so it must
    ''' not change after a file has been written.
    ''' </summary>
    Friend ReadOnly Property Caption As String
        Get
            If s__Caption.Length = 0 Then
                Select Case e__Type
                    Case clsAssetDictionaries.enumAssetDictionaryType.adt_Resources
                        s__Caption = My.Resources.T_AssetNameResources
                    Case clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts
                        s__Caption = My.Resources.T_AssetNameContexts
                    Case clsAssetDictionaries.enumAssetDictionaryType.adt_Areas
                        s__Caption = My.Resources.T_AssetNameAreas
                    Case Else
                        s__Caption = "Unknown"
                End Select
            End If
            Return s__Caption
        End Get
    End Property

    Friend ReadOnly Property Names As List(Of String)
        Get
            Return o__Names
        End Get
    End Property

    Friend ReadOnly Property Revision As Integer
        Get
            Return i__Revision
        End Get
    End Property

#End Region 'Accessors

#Region "Mutators"
    ''' <summary>
    ''' The revision is bumped even if the lists were already empty, so the next save writes an
    ''' empty file.
    ''' </summary>
    Friend Sub Clear()
        o__Names.Clear()
        o__Hashes.Clear()
        i__Revision += 1
    End Sub

    ''' <summary>
    ''' The name is trimmed in place by f_CleanAssetName, so the trimmed text is what gets stored
    ''' and hashed. Blank names and names that differ only in case from an existing entry are
    ''' ignored. For example, " Door " is stored as "Door", and a later "DOOR" is skipped.
    ''' </summary>
    Friend Sub Add(ByVal s_AssetName As String)
        If f_CleanAssetName(s_AssetName) Then
            If Not HasName(s_AssetName) Then
                o__Names.Add(s_AssetName)
                o__Hashes.Add(s_AssetName.ToUpper.GetHashCode)
                i__Revision += 1
            End If
        End If
    End Sub

    Private Function f_CleanAssetName(ByRef s_AssetName As String) As Boolean
        'return false if no assetname remains
        s_AssetName = s_AssetName.Trim
        Return s_AssetName.Length > 0
    End Function

    ''' <summary>
    ''' Expects a name that is already trimmed, because the hash is taken without trimming.
    ''' </summary>
    Friend Function HasName(ByVal s_CleanName As String) As Boolean
        Return o__Hashes.Contains(s_CleanName.ToUpper.GetHashCode)
    End Function

#End Region 'Mutators

#Region "File I/O"

    ''' <summary>
    ''' For a caption of Areas this yields User_Areas.txt.
    ''' </summary>
    Friend ReadOnly Property FileName As String
        Get
            If s__FileName.Length = 0 Then
                'setup a simple file name
                s__FileName = "User_" & Caption & T_DictionaryFileExtension
            End If
            Return s__FileName
        End Get
    End Property

    Friend ReadOnly Property FilePath As String
        Get
            Dim b_HasDictionaryFolder As Boolean = o_G.Options.HasDictionaryFolder
            Return System.IO.Path.Combine(o_G.Options.DictionaryFolder, FileName)
        End Get
    End Property

    ''' <summary>
    ''' Returns False without throwing when the source file is missing, the destination folder is
    ''' absent, a file of the same name already exists there (it is never overwritten), or the copy
    ''' raises.
    ''' </summary>
    Friend Function CopyTo(ByVal s_NewFolder As String) As Boolean
        Dim b_Returned As Boolean = False
        Try
            'NOTE:  This sub does not throw errors; please test the result and return value for success
            If System.IO.Directory.Exists(s_NewFolder) Then
                If System.IO.File.Exists(FilePath) Then
                    Dim s_NewFilePath As String = System.IO.Path.Combine(s_NewFolder, FileName)
                    If Not System.IO.File.Exists(s_NewFilePath) Then
                        System.IO.File.Copy(FilePath, s_NewFilePath)
                        b_Returned = True
                    End If
                End If
            End If
        Catch ex As Exception
            b_Returned = False
        End Try
        Return b_Returned
    End Function

    ''' <summary>
    ''' Each line goes through Add, so lines are trimmed and blank lines and case-insensitive
    ''' duplicates are dropped. Because Add raises the revision above the saved revision of 0, the
    ''' next SaveToDisk rewrites the file in its cleaned form.
    ''' </summary>
    Private Sub LoadFromDisk()
        Dim i_Revision As Integer = i__Revision
        Try
            If System.IO.File.Exists(FilePath) Then
                For Each s_Line As String In System.IO.File.ReadAllLines(FilePath)
                    Add(s_Line) 'this increases the Revision number
                Next s_Line
            End If
        Catch ex As Exception
            p_HandleError(String.Format("While reading Dictionary file at {0}", FilePath), "Exception", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Names are joined with CRLF and no trailing newline, and the file is overwritten. The saved
    ''' revision is updated only after a successful write, so a failed write is retried on the next
    ''' save.
    ''' </summary>
    Friend Sub SaveToDisk()
        If i__SaveRevision <> i__Revision Then
            Try
                Using o_File As New System.IO.StreamWriter(FilePath, False)
                    o_File.Write(Join(o__Names.ToArray, vbCrLf))
                End Using
                i__SaveRevision = i__Revision
            Catch ex As Exception
                p_HandleError(String.Format("While writing dictionary file at {0}", FilePath), "Exception", ex)
            End Try
        End If
    End Sub
#End Region 'File I/O

#Region "File Menu"
    ''' <summary>
    ''' Shows the editor modally for this dictionary; the active map is told that its assets changed
    ''' only when the user confirms with OK.
    ''' </summary>
    Friend Sub Edit()
        Using frm As New frmAssetDictionaryEditor
            frm.AssetDictionary = Me
            If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If o_G.Maps.HasActiveMap Then
                    o_G.Maps.ActiveMap.Notify(clsMap.enumMapNotification.edn_AssetsUpdated, Nothing)
                End If
            End If
            frm.AssetDictionary = Nothing
        End Using
    End Sub

#End Region 'File Menu

End Class
