' Represents one source map document and the SQL text that loads its content into the shared
' SQLite-backed database. Load decides from the current Status and the requested doc link action
' whether to read the map. f_LoadMap then tries four sources in turn: a map already open in
' MindManager, a fresh cache file, the Document.xml entry extracted from the map archive, and
' finally opening the map through MindManager. Statements collect in s__SQL: GetSQL seeds it with
' the sd row, then VCO, doc link and asset rows are appended, and SubmitSQL sends the list to the
' database. Unload removes the document's rows and clears the list, so the next GetSQL rebuilds it
' from scratch.
Imports Ionic.Zip
Imports System.IO
Imports System.Data.SQLite
Imports Mindjet.MindManager.Interop

Friend Class clsSourceDoc

#Region " Objects and variables "

  Private Const T_DocumentZipFile As String = "Document.zip"
  ''' <summary>
  ''' Name of the single archive entry that f_LoadMap extracts into the temp folder and hands to the
  ''' map reader when reading a map file directly.
  ''' </summary>
  Private Const T_DocumentXMLFile As String = "Document.xml"

  ''' <summary>
  ''' Load sets sds_Loaded or sds_LoadFailed from the outcome of a map read, and Unload sets
  ''' sds_Unloaded; the Status setter clears Log on the move to sds_Unloaded.
  ''' </summary>
  Friend Enum enumSourceDocStatus As Integer
    sds_Unloaded = 0
    sds_Loaded = 1
    sds_LoadFailed = 2
  End Enum

  ' Instance generic
  Private e__Status As enumSourceDocStatus = enumSourceDocStatus.sds_Unloaded
  ''' <summary>
  ''' Re-entrancy guard for Load. A nested Load on this instance while one is running does nothing
  ''' and returns True.
  ''' </summary>
  Private b__IsLoadBusy As Boolean = False
  ''' <summary>
  ''' Re-entrancy guard for Unload, so a nested Unload during doc link handling or database removal
  ''' is skipped.
  ''' </summary>
  Private b__IsUnloadBusy As Boolean = False
  ''' <summary>
  ''' Accumulates failure messages, one per line, through the Log property.
  ''' </summary>
  Private s__Log As String = String.Empty

  ''' <summary>
  ''' Zero means not yet computed; DocumentID fills it from a hash of the upper-cased path on first
  ''' read.
  ''' </summary>
  Private i__DocumentID As Integer = 0 ' Mapped to sd_id in table sd
  Private o__Subscribers As New List(Of clsSubscriber)
  Private e__DocumentType As enumDocumentType = enumDocumentType.edt_None
  Private s__FilePath As String = String.Empty
  Private s__FileName As String = String.Empty
  Private s__CachePath As String = String.Empty
  ''' <summary>
  ''' This literal acts as the "no successful load recorded" marker: IsReloadRequired treats it as
  ''' forcing a reload, and Load failure and Unload reset to it.
  ''' </summary>
  Private d__LastLoadTime As Date = #12:00:00 PM#

  ''' <summary>
  ''' Starts True so the first check after construction reports that a read is needed.
  ''' </summary>
  Private b__IsReloadRequired As Boolean = True ' If true the doc will be scanned
  Private b__IsShared As Boolean = False
  Private b__ScanJournals As Boolean = False
  Private o__DocLinks As clsDocLinks

#Region " MindManager map - only used when a doc is loaded "

  ''' <summary>
  ''' f_LoadMap clears this at the start of every read and sets it only when the file is already
  ''' open in MindManager; IsReloadRequired and Dump use it to look the map up in o_G.Maps.
  ''' </summary>
  Private m__SourceMap As Document

#End Region

  ' Object to hold VCO's
  Private o__MapReader As clsMapReader = Nothing
  Private o__Assets As clsAssets = Nothing

  ' SQL build object variables

  Private s__SQL As New List(Of String)
  ''' <summary>
  ''' Scratch buffers shared by GetSQL, GetDocLinksSQL and GetAssetsSQL; each statement clears them
  ''' before appending its columns and values.
  ''' </summary>
  Private sb__ColumnList As New Text.StringBuilder
  Private sb__ValueList As New Text.StringBuilder

#End Region

#Region " Start & End "

  Friend Sub New()
    ' Nothing for now
  End Sub

  ''' <summary>
  ''' When disconnecting with PersistDatabaseFile set, the document's database rows are left in
  ''' place; in every other case Unload removes them first. Owned child objects are then destroyed
  ''' and released.
  ''' </summary>
  Friend Sub Destroy(ByVal b_Disconnecting As Boolean)
    ' Break back references to VSTO Application and Addin objects
    ' Before leaving scope

    If b_Disconnecting Then
      If Not o_G.Options.PersistDatabaseFile Then Unload()
    Else
      Unload()
    End If
    If o__MapReader IsNot Nothing Then
      o__MapReader.Destroy()
      o__MapReader = Nothing
    End If
    If o__Subscribers IsNot Nothing Then
      ' Each subscriber is destroyed and its slot nulled before the list itself is cleared and
      ' dropped.
      For i_Index As Integer = 0 To o__Subscribers.Count - 1
        o__Subscribers(i_Index).Destroy()
        o__Subscribers(i_Index) = Nothing
      Next
      o__Subscribers.Clear()
      o__Subscribers = Nothing
    End If
    If o__DocLinks IsNot Nothing Then
      o__DocLinks.Destroy()
      o__DocLinks = Nothing
    End If
    m__SourceMap = Nothing
  End Sub

#End Region

#Region " Document and properties and access and stuff "

  Friend ReadOnly Property DocumentType() As enumDocumentType
    Get
      ' edt_None doubles as "not yet derived": the type is parsed from FilePath on first read, and
      ' the FilePath setter resets it to edt_None.
      If e__DocumentType = enumDocumentType.edt_None Then
        ' Call f_ParseURL to set the document type
        Dim s_FileName As String = String.Empty

        Utilities.f_ParseURL(FilePath, Nothing, False, s_FileName, e__DocumentType, Nothing)
      End If
      Return e__DocumentType
    End Get
  End Property

  Friend Property IsShared() As Boolean
    Get
      Return b__IsShared
    End Get
    Set(ByVal b_Shared As Boolean)
      b__IsShared = b_Shared
    End Set
  End Property

  Friend Property ScanJournals() As Boolean
    Get
      Return b__ScanJournals
    End Get
    Set(ByVal b_ScanJournals As Boolean)
      b__ScanJournals = b_ScanJournals
    End Set
  End Property

  Friend ReadOnly Property Subscribers() As List(Of clsSubscriber)
    Get
      If o__Subscribers Is Nothing Then
        o__Subscribers = New List(Of clsSubscriber)
      End If
      Return o__Subscribers
    End Get
  End Property

  Friend ReadOnly Property HasSubscribers() As Boolean
    Get
      Dim b_Yes As Boolean = False
      If o__Subscribers IsNot Nothing Then
        b_Yes = o__Subscribers.Count > 0
      End If
      Return b_Yes
    End Get
  End Property

  Friend ReadOnly Property HasSubscriber(ByVal i_SubscriberID As Integer) As Boolean
    Get
      ' N_NoIndex is the "not found" value from f_FindSubscriber.
      Return f_FindSubscriber(i_SubscriberID) <> N_NoIndex
    End Get
  End Property

  ''' <summary>
  ''' Duplicate IDs are ignored, so each subscriber ID appears at most once in the list.
  ''' </summary>
  Friend Sub AddSubscriber(ByVal i_SubscriberID As Integer)
    If f_FindSubscriber(i_SubscriberID) = N_NoIndex Then
      Subscribers.Add(New clsSubscriber(i_SubscriberID))
    End If
  End Sub

  ''' <summary>
  ''' Removing an ID that is not present does nothing.
  ''' </summary>
  Friend Sub RemoveSubscriber(i_SubscriberID As Integer)
    Dim i_Index As Integer = f_FindSubscriber(i_SubscriberID)
    If i_Index <> N_NoIndex Then
      Subscribers.RemoveAt(i_Index)
    End If
  End Sub

  ''' <summary>
  ''' Linear search by SubscriberID that returns the first matching index. It returns N_NoIndex when
  ''' the list is Nothing or has no match.
  ''' </summary>
  Private Function f_FindSubscriber(ByVal i_SubscriberID As Integer) As Integer
    Dim i_Index As Integer = N_NoIndex

    If o__Subscribers IsNot Nothing Then
      For i As Integer = 0 To o__Subscribers.Count - 1
        If Subscribers.Item(i).SubscriberID = i_SubscriberID Then
          i_Index = i
          Exit For
        End If
      Next
    End If
    Return i_Index
  End Function

  ''' <summary>
  ''' Unlike the DocLinks property, this check does not create the doc link collection when none
  ''' exists.
  ''' </summary>
  Friend ReadOnly Property HasDocLinks() As Boolean
    Get
      Dim b_Yes As Boolean = False
      If o__DocLinks IsNot Nothing Then
        b_Yes = DocLinks.HasDocLinks
      End If
      Return b_Yes
    End Get
  End Property

  Friend ReadOnly Property DocLinks() As clsDocLinks
    Get
      If o__DocLinks Is Nothing Then
        ' The collection is created with the ID and type as they stand at first access.
        o__DocLinks = New clsDocLinks(DocumentID, DocumentType)
      End If
      Return o__DocLinks
    End Get
  End Property

  Friend Property SourceMap() As Document
    Get
      Return m__SourceMap
    End Get
    Set(value As Document)
      m__SourceMap = value
    End Set
  End Property

  ''' <summary>
  ''' Write-once path. Only the first non-empty assignment is kept, trimmed, and the cached cache
  ''' path, file name and type are reset so they are derived again from it.
  ''' </summary>
  Friend Property FilePath() As String
    Get
      Return s__FilePath
    End Get
    Set(ByVal s_FilePath As String)
      ' Once allocated, file path should never change
      If s__FilePath.Length = 0 Then
        s__FilePath = s_FilePath.Trim
        s__CachePath = String.Empty
        s__FileName = String.Empty
        e__DocumentType = enumDocumentType.edt_None
      End If
    End Set
  End Property

  Friend ReadOnly Property FileName() As String
    Get
      ' Not saved in RM3, or used for ID
      If s__FileName.Length = 0 Then
        s__FileName = "Unnamed"
        If FilePath.Length > 0 Then
          s__FileName = Path.GetFileName(FilePath)
        End If
      End If
      Return s__FileName
    End Get
  End Property

  Friend ReadOnly Property CacheExtension() As String
    Get
      ' Either this document's own flag or the global option selects the journal cache extension.
      If ScanJournals Or o_G.Options.ScanJournals Then
        Return T_JCacheFileExtension
      Else
        Return T_ACacheFileExtension
      End If
    End Get
  End Property

  Friend ReadOnly Property CachePath() As String
    Get
      ' Computed once from the document path with its extension replaced. Later changes to the
      ' options that drive CacheExtension do not alter a path already cached.
      If s__CachePath.Length = 0 AndAlso s__FilePath.Length > 0 Then
        s__CachePath = Path.ChangeExtension(s__FilePath, CacheExtension)
      End If
      Return s__CachePath
    End Get
  End Property

  ''' <summary>
  ''' A cache file is usable only when forced refresh is off, the cache exists, and it was written
  ''' no earlier than the map. For example, a map written at 10:00 with a cache from 10:05 is
  ''' usable; if the map is then saved at 10:10, it is not.
  ''' </summary>
  Private Function f_HasUsableCacheFile() As Boolean
    ' Check whether we have a usable cache file
    Dim b_Yes As Boolean = False
    If Not o_G.Options.RefreshCacheFiles Then
      If File.Exists(CachePath) Then
        Dim d_DocumentLastWrite As Date
        Dim d_CacheLastWrite As Date
        d_DocumentLastWrite = File.GetLastWriteTime(FilePath)
        d_CacheLastWrite = File.GetLastWriteTime(CachePath)
        b_Yes = d_CacheLastWrite >= d_DocumentLastWrite
      End If
    End If
    Return b_Yes
  End Function

  ''' <summary>
  ''' The getter re-evaluates only when asked to refresh and the flag is currently False; a True
  ''' flag stays True until set. A document that is not loaded always needs a reload. For a local
  ''' map, an open MindManager map is asked whether it has unscanned changes; otherwise the file's
  ''' last write time is compared with the last load time. The getter stores its result in the flag.
  ''' </summary>
  Friend Property IsReloadRequired(Optional b_RefreshOnRead As Boolean = False) As Boolean
    Get
      ' Will check against last write time
      If b_RefreshOnRead AndAlso Not b__IsReloadRequired Then
        If Not Status = enumSourceDocStatus.sds_Loaded Then
          b__IsReloadRequired = True
        Else
          Select Case DocumentType

          Case enumDocumentType.edt_LocalMap
            If m__SourceMap IsNot Nothing Then
              b__IsReloadRequired = o_G.Maps(m__SourceMap, True).HasUnscannedChanges(True)
            Else
              b__IsReloadRequired = True
              ' A missing file or the no-load marker leaves the flag True. Otherwise, for example,
              ' a load at 10:00 and a file write at 10:03 gives True.
              If IO.File.Exists(s__FilePath) AndAlso d__LastLoadTime <> #12:00:00 PM# Then
                Dim d_LastWrite As Date = IO.File.GetLastWriteTime(FilePath)
                b__IsReloadRequired = d__LastLoadTime < d_LastWrite
              End If
            End If
          End Select
        End If
      End If
      Return b__IsReloadRequired
    End Get

    Set(b_ReloadRequired As Boolean)
      b__IsReloadRequired = b_ReloadRequired
    End Set
  End Property

  ''' <summary>
  ''' Upper-casing first makes paths that differ only in letter case map to the same ID, which is
  ''' written as sd_id in the sd rows.
  ''' </summary>
  Friend ReadOnly Property DocumentID() As Integer
    Get
      If i__DocumentID = 0 Then
        ' Set the unique ID from the file path
        i__DocumentID = FilePath.ToUpper.GetHashCode
      End If
      Return i__DocumentID
    End Get
  End Property

#Region " Assets "

  ''' <summary>
  ''' Like HasDocLinks, this does not create the asset collection when none exists.
  ''' </summary>
  Friend ReadOnly Property HasAssets() As Boolean
    Get
      Dim b_Yes As Boolean = False
      If o__Assets IsNot Nothing Then
        b_Yes = Assets.HasAssets
      End If
      Return b_Yes
    End Get
  End Property

  Friend ReadOnly Property Assets() As clsAssets
    Get
      If o__Assets Is Nothing Then
        o__Assets = New clsAssets(DocumentID)
      End If
      Return o__Assets
    End Get
  End Property

#End Region

#Region " File system & cache related "

  Private ReadOnly Property MapReader() As clsMapReader
    Get
      If o__MapReader Is Nothing Then
        o__MapReader = New clsMapReader(Me)
      End If
      Return o__MapReader
    End Get
  End Property

  ''' <summary>
  ''' Writes the whole current statement list, joined with CRLF, over any existing cache file.
  ''' Failures are passed to p_HandleError rather than thrown, so a failed cache write does not fail
  ''' the load.
  ''' </summary>
  Private Sub p_WriteCacheFile()
    ' Cache the SQL file to disk
    ' We only save one cache file per document, regardless of which file is pushed to o_G.Database
    If o_G.Options.UseCacheFiles Then
      Try
        Using sw As New IO.StreamWriter(CachePath, False)
          ' GetSQL is read here, so the sd header statements are present even if nothing else was
          ' added.
          sw.Write(Join(GetSQL.ToArray, vbCrLf))
        End Using
      Catch ex As Exception
        p_HandleError(String.Format("While writing cache file at {0}", CachePath), "Exception", ex)
      End Try
    End If
  End Sub

#End Region

  Friend Sub StartAddingVCOs()
    ' Reading GetSQL first guarantees that the sd header statements precede this marker and the
    ' VCO rows that follow it.
    GetSQL.Add("/* vco */")

  End Sub

  Friend Sub AddVCO(o_VCO As clsVCO)
    ' The VCO receives this instance so that its export can work with this document's SQL list.
    o_VCO.SQLExport(Me)
  End Sub

  Friend Sub EndAddingVCOs()

  End Sub

  ' Generates and submits the SQL.

  Friend Sub SubmitSQL(e_Action As clsDocLink.enumDocLinkAction)
    ' Sends the in-memory statement list; f_LoadMap instead passes a cache file path and this
    ' instance.
    o_G.Database.AddSourceDoc(GetSQL.ToArray, e_Action, Nothing)
  End Sub

  ''' <summary>
  ''' For a loaded document, Load and LoadAll always reread, while Reload and ReloadAll reread only
  ''' when IsReloadRequired(True) reports a change. For an unloaded or failed document, reload
  ''' actions are turned into plain loads. Actions matched by no case leave both flags False, so
  ''' nothing is read and True is returned.
  ''' </summary>
  Friend Function Load(e_Action As clsDocLink.enumDocLinkAction, b_PublishOnly As Boolean) As Boolean
    ' Based on parameters and status, ititiates a doc load action
    ' Action can be overridden (for public/private linked sets)

    ' Presumes that any doc loaded should have been subscribed, if consumer

    ' Returns status for caller normally ignored
    ' Caller, if publisher, will use shared object status, not this

    Dim b_Success As Boolean = True

    If Not b__IsLoadBusy Then ' Only run once per explicit Load() call
      b__IsLoadBusy = True
      Try

      ' Publish-only loads do not add the document to the query session.
      If Not b_PublishOnly Then o_G.Database.AddToQuerySession(DocumentID)

      Dim b_ActionLoadMap As Boolean = False
      Dim b_ActionRecurseLinkedDocs As Boolean = False
      ' Stays UseDefault when no read is attempted or the type is not a local map; then Status is
      ' left unchanged and the result stays True.
      Dim t_FinalLoadDoc As TriState = TriState.UseDefault

      Select Case Status
        Case enumSourceDocStatus.sds_Loaded
          ' Filter actions depending on status
          Select Case e_Action
            Case clsDocLink.enumDocLinkAction.dla_Load
              b_ActionLoadMap = True
              b_ActionRecurseLinkedDocs = False
            Case clsDocLink.enumDocLinkAction.dla_LoadAll
              b_ActionLoadMap = True
              b_ActionRecurseLinkedDocs = True
            Case clsDocLink.enumDocLinkAction.dla_Reload
              b_ActionLoadMap = IsReloadRequired(True)
              b_ActionRecurseLinkedDocs = False
            Case clsDocLink.enumDocLinkAction.dla_ReloadAll
              b_ActionLoadMap = IsReloadRequired(True)
              b_ActionRecurseLinkedDocs = True
          End Select
        Case Else
          ' Leave actions as they are (clsDoc.Unloaded and clsDoc.LoadFailed)
          Select Case e_Action
            Case clsDocLink.enumDocLinkAction.dla_Load
              b_ActionLoadMap = True
              b_ActionRecurseLinkedDocs = False
            Case clsDocLink.enumDocLinkAction.dla_LoadAll
              b_ActionLoadMap = True
              b_ActionRecurseLinkedDocs = True
            Case clsDocLink.enumDocLinkAction.dla_Reload
              ' Reload is taken to mean load, not reload
              e_Action = clsDocLink.enumDocLinkAction.dla_Load
              b_ActionLoadMap = True
              b_ActionRecurseLinkedDocs = False
            Case clsDocLink.enumDocLinkAction.dla_ReloadAll
              ' Reload is taken to mean load, not reload
              e_Action = clsDocLink.enumDocLinkAction.dla_LoadAll
              b_ActionLoadMap = True
              b_ActionRecurseLinkedDocs = True
          End Select
      End Select

      ' Load this doc if required
      If b_ActionLoadMap Then
        ' The flag is cleared before reading, so a read that fails does not set it back to True.
        IsReloadRequired(False) = False

        ' The old rows are removed before the new ones are added. Passing the action lets Unload
        ' keep the last load time when reloading.
        If Not b_PublishOnly Then Unload(e_Action)
        Select Case DocumentType
          Case enumDocumentType.edt_LocalMap
            t_FinalLoadDoc = Utilities.f_BoolToTristate(f_LoadMap(e_Action, b_PublishOnly))
        End Select
      End If

      ' Handle doclinks if published or only being refreshed
      If Not b_PublishOnly Then
        ' When the map is not reread but recursion is requested, existing links only get the
        ' action queued, without being applied.
        If Not b_ActionLoadMap And b_ActionRecurseLinkedDocs Then
          ' Only refresh doclinks
          If HasDocLinks Then DocLinks.AddActions(e_Action, False)
        End If
        ' CBool treats UseDefault as True, so queued link actions are applied both after a
        ' successful read and when no read was attempted. Only an explicit failed read skips them.
        If CBool(t_FinalLoadDoc) And b_ActionRecurseLinkedDocs Then
          If DocLinks.HasDocLinks Then DocLinks.ApplyActions()
        End If
      End If

      ' Final status for caller
      If t_FinalLoadDoc = TriState.True Then
        Status = enumSourceDocStatus.sds_Loaded
        ' Publish-only loads set the status but do not stamp the load time used by
        ' IsReloadRequired.
        If Not b_PublishOnly Then d__LastLoadTime = Now
      ElseIf t_FinalLoadDoc = TriState.False Then
        Status = enumSourceDocStatus.sds_LoadFailed
        d__LastLoadTime = #12:00:00 PM#
        b_Success = False
      End If

      Finally
        b__IsLoadBusy = False
      End Try
    End If
    Return b_Success
  End Function

  ''' <summary>
  ''' Acts only on a loaded document and not while already unloading. A following Reload or
  ''' ReloadAll counts as preserving cached data: doc links are queued for unload with the preserve
  ''' flag cleared, and the last load time is kept.
  ''' </summary>
  Friend Sub Unload(Optional e_FollowingAction As clsDocLink.enumDocLinkAction = clsDocLink.enumDocLinkAction.dla_None)
    ' Remove VCOs for a single doc (if loaded)
    ' Mark as unloaded
    ' If required, unload doclinks but do not apply yet
    If Status = enumSourceDocStatus.sds_Loaded AndAlso Not b__IsUnloadBusy Then
      b__IsUnloadBusy = True

      ' Unload doclinks if not reloading
      Dim b_PreserveCachedData As Boolean = False
      b_PreserveCachedData = e_FollowingAction = clsDocLink.enumDocLinkAction.dla_Reload Or e_FollowingAction = clsDocLink.enumDocLinkAction.dla_ReloadAll
      ' The second argument is True unless a reload follows.
      If HasDocLinks Then DocLinks.AddActions(clsDocLink.enumDocLinkAction.dla_Unload, Not b_PreserveCachedData)

      ' Remove SQL for doc VCOs (query will include purging lingering unused doclink data)
      o_G.Database.RemoveSourceDoc(DocumentID)

      ' Clear any cached SQL statements
      s__SQL.Clear()

      ' Mark as Unloaded unless already preserving cache
      If Not b_PreserveCachedData Then
        Log = String.Empty
        d__LastLoadTime = #12:00:00 PM# ' Or facilitating immediate reload
      End If
      ' This changes the status away from Loaded, so the Status setter clears Log here in every
      ' case, including reloads.
      Status = enumSourceDocStatus.sds_Unloaded

      b__IsUnloadBusy = False
    End If
  End Sub

  Friend Property Status() As enumSourceDocStatus
    Get
      Return e__Status
    End Get
    Set(ByVal e_Status As enumSourceDocStatus)
      ' Assigning the current value does nothing, so Log is cleared only on an actual move to
      ' Unloaded.
      If e_Status <> e__Status Then
        Select Case e_Status
          Case enumSourceDocStatus.sds_Unloaded
            Log = String.Empty ' Facilitate destroy if required
        End Select

        e__Status = e_Status
      End If
    End Set
  End Property

  Friend Property Log() As String
    Get
      Return s__Log
    End Get
    Set(ByVal s_Message As String)
      ' An empty string clears the log; any other value is appended on a new line. For example,
      ' "A" followed by "B" gives "A", CRLF, "B". Appended messages are also mirrored to
      ' diagnostics when map reader diagnostics are on.
      If s_Message.Length = 0 Then
        ' Clear log, during Unload()
        s__Log = String.Empty
      Else
        If s__Log.Length > 0 Then s__Log &= vbCrLf
        s__Log &= s_Message
        If o_G.Diagnostic.MapReader Then
          o_G.Diagnostic.Append(s_Message)
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Tries the sources in order and stops at the first success. Failures along the way only add to
  ''' Log. A cache file is written only after a successful raw archive read or a read of a map
  ''' opened from disk.
  ''' </summary>
  Private Function f_LoadMap(e_Action As clsDocLink.enumDocLinkAction, b_PublishOnly As Boolean) As Boolean
    ' Use cache file or read from disk as necessary

    Dim b_Success As Boolean
    Dim o_Map As Document
    Dim b_FileExists As Boolean = IO.File.Exists(FilePath)
    b_Success = False
    m__SourceMap = Nothing

    ' Is the doc already open in MM ?
    ' This will only match the local (edited) doc in the case of a shared file.
    For Each o_Map In m_MindManager.Documents(True)
      If String.Compare(o_Map.FullName, FilePath, True) = 0 Then
        ' Note the regular map, read it
        m__SourceMap = o_Map
        If o_G.Diagnostic.MapReader Then o_G.Diagnostic.Append(String.Format("clsSourceDoc.f_LoadMap() : Reading already open map: {0}", FileName))
        If MapReader.LoadMap(o_Map, e_Action, b_PublishOnly) Then
          b_Success = True
        Else
          Log = String.Format("Failed to load already open map at {0}", o_Map.FullName)
        End If
        Exit For
      End If
    Next

    ' Find a cache file
    If Not b_Success AndAlso o_G.Options.UseCacheFiles Then
      If b_FileExists AndAlso f_HasUsableCacheFile() Then
        ' Import the SQL from the cache file
        If o_G.Diagnostic.MapReader Then o_G.Diagnostic.Append(String.Format("clsSourceDoc.f_LoadMap() : Loading cached file from disk: {0}", CachePath))
        If o_G.Database.AddSourceDoc(CachePath, e_Action, Me) Then
          b_Success = True
        Else
          Log = String.Format("Failed to load cache file from {0}", CachePath)
        End If
      End If
    End If

    ' Try reading directly from MM file
    If Not b_Success Then
      Try
        If b_FileExists Then
          If o_G.Diagnostic.MapReader Then o_G.Diagnostic.Append(String.Format("clsSourceDoc.f_LoadMap() : Reading raw map {0} extracted from {1}", T_DocumentXMLFile, FileName))
          ' Reads raw map only, not the maps/topics subfolder maps
          Using z As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(FilePath)
            ' Only the Document.xml entry is extracted, overwriting any earlier copy in the shared
            ' temp folder.
            z.ExtractSelectedEntries("name=" & T_DocumentXMLFile, "", o_G.TempFolder, ExtractExistingFileAction.OverwriteSilently)
            If File.Exists(Path.Combine(o_G.TempFolder, T_DocumentXMLFile)) Then
              ' publish-only is forced to False for this raw read, as the inline note says.
              If MapReader.LoadMap(Path.Combine(o_G.TempFolder, T_DocumentXMLFile), e_Action, False) Then ' b_PublishOnly not passed in raw mode)
                b_Success = True
                p_WriteCacheFile()
              Else
                Log = String.Format("Failed to load file direct from disk at {0}", FilePath)
              End If
            End If
          End Using ' closes z
        End If
      Catch ex As Exception
        Log = String.Format("Exception while loading file direct from disk at {0}{1}{2}", FilePath, vbCrLf, ex.ToString)
      End Try
    End If

    ' Otherwise, if required, open it from disk and read it
    If Not b_Success Then
      Try
        If b_FileExists Then
          If o_G.Diagnostic.MapReader Then o_G.Diagnostic.Append(String.Format("clsSourceDoc.f_LoadMap() : Opening map from disk: {0}", FileName))
          ' Last resort: the map is opened through MindManager and always closed in the Finally
          ' block, whether or not the read succeeds.
          o_Map = m_MindManager.Documents(True).Open(FilePath, "", False)
          Try
          If MapReader.LoadMap(o_Map, e_Action, b_PublishOnly) Then
            b_Success = True
            p_WriteCacheFile()
          Else
            Log = String.Format("Failed to load just opened map at {0}", o_Map.FullName)
          End If
          Finally
            o_Map.Close()
          End Try
        End If
      Catch ex As Exception
        Log = String.Format("Exception while loading map opened from disk at {0}{1}{2}", FilePath, vbCrLf, ex.ToString)
      End Try
    End If

    o_Map = Nothing

    Return b_Success
  End Function

#Region " ->SQL"

  Friend ReadOnly Property GetSQL() As List(Of String)
    Get
      If s__SQL.Count = 0 Then
        s__SQL.Add(String.Format("{0}{2}{1}", "/* ", " */", "sd"))

        ' Core required data
        sb__ColumnList.Clear()
        sb__ValueList.Clear()
        p_AppendSQLValue("sd_id", DocumentID.ToString)
        p_AppendSQLValue("sd_path", sqlNames.f_SQLWrapText(FilePath))
        p_AppendSQLValue("sd_name", sqlNames.f_SQLWrapText(FileName))
        p_AppendSQLValue("sd_type", CInt(DocumentType).ToString)

        ' Close off INSERT command
        s__SQL.Add(String.Format("REPLACE INTO {0} ({1}) VALUES({2});", "sd", sb__ColumnList, sb__ValueList))
      End If
      Return s__SQL
    End Get
  End Property

  ''' <summary>
  ''' Adds a comma before every column after the first. After sd_id and sd_path, for example, the
  ''' column text is "sd_id, sd_path".
  ''' </summary>
  Private Sub p_AppendSQLValue(ByVal s_ColumnName As String, ByVal s_Value As String)
    If sb__ColumnList.Length > 0 Then
      sb__ColumnList.Append(", ")
      sb__ValueList.Append(", ")
    End If
    sb__ColumnList.Append(s_ColumnName)
    sb__ValueList.Append(s_Value)
  End Sub

  Friend Sub GetDocLinksSQL()
    If HasDocLinks Then
      GetSQL.Add(String.Format("{0}{2}{1}", "/* ", " */", "sdl"))
      For Each o_DocLink As clsDocLink In DocLinks.DocLinks
        If o_DocLink.Type = clsDocLink.enumDocLinkType.dlt_Named Or o_DocLink.Type = clsDocLink.enumDocLinkType.dlt_Mask Then
          If o_DocLink.Action <> clsDocLink.enumDocLinkAction.dla_Delete Then
            sb__ColumnList.Clear()
            sb__ValueList.Clear()
            p_AppendSQLValue("sd_id", DocumentID.ToString)
            p_AppendSQLValue("sdl_url", sqlNames.f_SQLWrapText(o_DocLink.Url))
            ' Close off INSERT command
            GetSQL.Add(String.Format("REPLACE INTO {0} ({1}) VALUES({2});", "sdl", sb__ColumnList, sb__ValueList))
          End If
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Only deployed assets are written. A blank name uses INSERT OR IGNORE, so an existing
  ''' conflicting row is kept, while a named asset uses INSERT OR REPLACE, which overwrites it.
  ''' </summary>
  Friend Sub GetAssetsSQL()
    Dim s_Conflict As String
    If HasAssets Then
      GetSQL.Add(String.Format("{0}{2}{1}", "/* ", " */", "ast"))
      For Each o_Asset As clsAsset In Assets.Assets
        If o_Asset.IsDeployed Then
          sb__ColumnList.Clear()
          sb__ValueList.Clear()
          p_AppendSQLValue("ast_id", o_Asset.ID.ToString)
          p_AppendSQLValue("ast_type", CInt(o_Asset.Type).ToString)
          p_AppendSQLValue("ast_inherit", CInt(o_Asset.Inheritable).ToString)
          p_AppendSQLValue("ast_format", CInt(o_Asset.Format).ToString)
          p_AppendSQLValue("ast_value", sqlNames.f_SQLWrapText(o_Asset.Value))
          p_AppendSQLValue("ast_group", sqlNames.f_SQLWrapText(o_Asset.Group))
          p_AppendSQLValue("ast_name", sqlNames.f_SQLWrapText(o_Asset.Name))
          ' Replace only when we have an ast_name value
          If o_Asset.Name.Trim.Length = 0 Then
            s_Conflict = "IGNORE"
          Else
            s_Conflict = "REPLACE"
          End If
          GetSQL.Add(String.Format("INSERT OR {0} INTO {1} ({2}) VALUES({3});", s_Conflict, "ast", sb__ColumnList, sb__ValueList))
        End If
      Next
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Cell indexes for Dump. Header, at 0, fills the spanning title row; 1 through 8 are the table
  ''' columns.
  ''' </summary>
  Private Enum enumDVN As Integer
    Header = 0
    DocType = 1
    ID = 2
    Status = 3
    SourceFilePath = 4
    CacheFilePath = 5
    InoGMaps = 6
    Subscribers = 7
    VCOs = 8
  End Enum

  ''' <summary>
  ''' With nine enum values, i_LastColumn is 8, so the row template holds placeholders {1} to {8}
  ''' and the title row spans 8 columns. A non-empty header writes the title and bold column names
  ''' first. The data row then fills every cell with a non-breaking space before the real values, so
  ''' index 0 is never empty.
  ''' </summary>
  Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder, ByVal s_Header As String)
    Dim s_TRHead As String = ""
    Dim s_TRBody As String = ""
    Dim s_TD(-1) As String

    ' Row head
    Dim i_LastColumn As Integer = System.Enum.GetValues(GetType(enumDVN)).Length - 1

    ' Row head with vco summary
    s_TRHead &= "<tr>"
    For i As Integer = 1 To i_LastColumn
      s_TRHead &= "<td valign=""top"">{" & i.ToString & "}</td>"
    Next
    s_TRHead &= "</tr>"

    ' Row body
    s_TRBody = "<tr><td colspan=" & i_LastColumn.ToString & ">{" & CInt(enumDVN.Header).ToString & "}</td></tr>" & vbCrLf & s_TRHead

    ' Clear details array and add field data
    ReDim s_TD(i_LastColumn)

    If s_Header.Length > 0 Then
      s_TD(enumDVN.Header) = String.Format("<b>{0}</b>", s_Header)
      s_TD(enumDVN.DocType) = String.Format("<b>{0}</b>", "Type")
      s_TD(enumDVN.ID) = String.Format("<b>{0}</b>", "ID")
      s_TD(enumDVN.Status) = String.Format("<b>{0}</b>", "Status")
      s_TD(enumDVN.VCOs) = String.Format("<b>{0}</b>", "# VCOs")
      s_TD(enumDVN.SourceFilePath) = String.Format("<b>{0}</b>", "Source path")
      s_TD(enumDVN.CacheFilePath) = String.Format("<b>{0}</b>", "Cache path")
      s_TD(enumDVN.InoGMaps) = String.Format("<b>{0}</b>", "In o_G.Maps")
      s_TD(enumDVN.Subscribers) = String.Format("<b>{0}</b>", "Subscribers")
      sb_Dump.AppendLine(String.Format(s_TRBody, s_TD))
    End If

    ' Populate body array data
    For i As Integer = 0 To i_LastColumn
      s_TD(i) = "&nbsp;"
    Next
    s_TD(enumDVN.DocType) = String.Format("{0}", DocumentType.ToString)
    s_TD(enumDVN.ID) = String.Format("{0}", DocumentID.ToString)
    s_TD(enumDVN.Status) = String.Format("{0}", Status.ToString)
    ' The VCO count is read from the database, not from the SQL list, so it reflects what is
    ' actually loaded.
    s_TD(enumDVN.VCOs) = String.Format("{0}", o_G.Database.GetVCOCount(DocumentID).ToString)
    s_TD(enumDVN.SourceFilePath) = String.Format("{0}", FilePath)
    s_TD(enumDVN.CacheFilePath) = String.Format("{0}", CachePath)
    Dim b_InMaps As Boolean = False
    If m__SourceMap IsNot Nothing Then
      ' Note that this may at times find the editable version of shared docs,
      ' rather than the published shared version
      b_InMaps = o_G.Maps(m__SourceMap, False) IsNot Nothing
    End If
    s_TD(enumDVN.InoGMaps) = b_InMaps.ToString
    ' The subscriber IDs are rendered as an HTML list; with no subscribers the list is empty.
    s_TD(enumDVN.Subscribers) = "<ul>"
    If HasSubscribers Then
      For i As Integer = 0 To Subscribers.Count - 1
        s_TD(enumDVN.Subscribers) &= String.Format("<li>{0}</li>" & vbCrLf, Subscribers(i).SubscriberID.ToString)
      Next
    End If
    s_TD(enumDVN.Subscribers) &= "</ul>"
    sb_Dump.AppendLine(String.Format(s_TRHead, s_TD))
  End Sub

#End Region

End Class
