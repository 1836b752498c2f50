' Wraps one open map document for the program: it caches per-document settings, tracks edit state,
' and prepares the marker groups the rest of the code relies on. Settings such as the dash
' destination, shared flag and journal scanning are read through lazily filled caches backed by
' document settings, and writes persist only on change. Notify is the entry point for document
' events. It updates the unpublished and unscanned flags from data changes, then forwards the
' event to the lazily created selection wrapper and, while it is visible, the pane.
' f_CreateMarkers, reached through HasMarkers, migrates and creates icon and text-label marker
' groups, while the Import methods copy marker labels into the shared asset dictionaries. Destroy
' releases the selection and query helpers and the document reference.
Option Explicit On
Option Infer Off
Imports Mindjet.MindManager.Interop

Friend Class clsMap

#Region "Data dictionary"


    Friend Const B_DefIsShared As Boolean = False
    Friend Const B_DefScanJournals As Boolean = False

#End Region 'Data dictionary

#Region "ENUMS"

    ''' <summary>
    ''' Events a caller passes to Notify. Only edn_DataModified with a topic changes this object's
    ''' state, and every value is forwarded unchanged to the selection and, when visible, the pane.
    ''' </summary>
    Friend Enum enumMapNotification
        edn_DocumentActivated
        edn_DocumentDeactivated
        edn_SelectionModified
        edn_DataModified
        edn_AssetsUpdated
        edn_OptionsUpdated
    End Enum

#End Region 'ENUMS

#Region "PROPERTY VARIABLES"

    Private m__Document As Document
    ''' <summary>
    ''' Cached dash destination. The getter reloads it from the document whenever it holds the
    ''' enum's zero value.
    ''' </summary>
    Private e__Destination As Utilities.enumDashDestination = Utilities.enumDashDestination.dde_None
    Private b__IsValidMap As Boolean = False
    ''' <summary>
    ''' TriState cache where UseDefault means the document setting has not been read yet, so the
    ''' first get loads it and later gets use the cached value. IsShared and ScanJournals use the
    ''' same scheme.
    ''' </summary>
    Private b__HasUnpublishedEdits As TriState = TriState.UseDefault
    ''' <summary>
    ''' Raised by Notify on ordinary data edits and cleared by reading the default property with the
    ''' reset flag set.
    ''' </summary>
    Private b__HasUnscannedChanges As Boolean = False
    Private b__IsShared As TriState = TriState.UseDefault
    Private b__ScanJournals As TriState = TriState.UseDefault
    ''' <summary>
    ''' Set by Notify on an ordinary data edit; nothing in this class clears it.
    ''' </summary>
    Private b__HasBeenEdited As Boolean = False
    Private b__IsEnabled As TriState = TriState.UseDefault
    ''' <summary>
    ''' Created on first use of Selection and released in Destroy.
    ''' </summary>
    Private o__Selection As clsSelection
    ''' <summary>
    ''' Caches only a successful marker setup; see HasMarkers.
    ''' </summary>
    Private b__HasMarkers As Boolean = False
    Private o__MapQuery As clsMapQuery = Nothing 'We want this to exist constantly
#End Region 'PROPERTY VARIABLES

#Region "ENUMS"
    ''' <summary>
    ''' Column slots for Dump. The count of members sets the number of table columns, and Header is
    ''' slot 0, the spanning title cell.
    ''' </summary>
    Private Enum enumDVN
        Header
        DocumentName
        DashDest
        UnpublishedChanges
        UnscannedChanges
    End Enum


#End Region 'ENUMS

#Region " Constructor"

    ''' <summary>
    ''' A map or map template counts as a valid map. When options ask to accumulate assets and the
    ''' resources dictionary check passes, resource and context marker labels are copied into the
    ''' shared dictionaries. ImportContexts then applies its own contexts check as well.
    ''' </summary>
    Friend Sub New(ByVal m_Document As Document, _
                   ByVal i_Index As Integer)
        m__Document = m_Document
        ' Any other document type leaves IsValidMap false, but the document is still kept and
        ' used.
        b__IsValidMap = (m__Document.Type = MmDocumentType.mmDocumentTypeMap) Or (m__Document.Type = MmDocumentType.mmDocumentTypeMapTemplate)

        If o_G.Options.AccumulateAssets Then
            If o_G.AssetDictionaries(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources) Then
                ImportResources()
                ImportContexts()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Calls Destroy on the owned selection and query helpers before dropping their references, and
    ''' clears the document reference.
    ''' </summary>
    Friend Sub Destroy()
        If o__Selection IsNot Nothing Then
            o__Selection.Destroy()
            o__Selection = Nothing
        End If

        m__Document = Nothing

        If o__MapQuery IsNot Nothing Then
            o__MapQuery.Destroy()
            o__MapQuery = Nothing
        End If
    End Sub 'Destroy 

#End Region 'Constructor

#Region "PROPERTIES"

    Friend ReadOnly Property Document() As Document
        Get
            Document = m__Document
        End Get
    End Property

    ''' <summary>
    ''' Builds the selection wrapper on first access from this map and its document, so Notify
    ''' always has one to forward to.
    ''' </summary>
    Friend ReadOnly Property Selection() As clsSelection
        Get
            If o__Selection Is Nothing Then
                o__Selection = New clsSelection(Me, m__Document)
            End If
            Selection = o__Selection
        End Get
    End Property

    Friend ReadOnly Property IsValidMap() As Boolean
        Get
            IsValidMap = b__IsValidMap
        End Get
    End Property

    ''' <summary>
    ''' Created on demand and kept until Destroy, so callers share one query object per map.
    ''' </summary>
    Friend ReadOnly Property MapQuery() As clsMapQuery
        Get
            If o__MapQuery Is Nothing Then
                o__MapQuery = New clsMapQuery
            End If
            MapQuery = o__MapQuery
        End Get
    End Property

    ''' <summary>
    ''' Flowchart documents cannot choose a dash destination.
    ''' </summary>
    Friend ReadOnly Property CanEditDashDestination() As Boolean
        Get
            CanEditDashDestination = m__Document.IsFlowchart = False
        End Get
    End Property 'CanEditDashDestination

    ''' <summary>
    ''' Reads lazily. Flowcharts are pinned to the task pane without consulting the document, and
    ''' other documents read the stored setting with 1 as the fallback. The setter writes the
    ''' setting only when the value changes.
    ''' </summary>
    Friend Property DashDestination() As Utilities.enumDashDestination
        Get
            ' Comparing an enum to Nothing tests for its zero value, so a cached zero causes the
            ' setting to be read again on each get.
            If e__Destination = Nothing Then
                If CanEditDashDestination Then
                    e__Destination = Commons.f_ReadDocSetting(m__Document, "DashDestination", 1)
                Else
                    e__Destination = Utilities.enumDashDestination.dde_Taskpane
                End If
            End If
            DashDestination = e__Destination
        End Get
        Set(ByVal Value As Utilities.enumDashDestination)
            ' Skipping an equal value avoids rewriting the document setting.
            If e__Destination = Value Then Exit Property
            e__Destination = Value
            Commons.p_WriteDocSetting(m__Document, "DashDestination", CInt(e__Destination), 1, False)
        End Set
    End Property 'DashDestination

#End Region 'PROPERTIES

#Region "METHODS"
    ''' <summary>
    ''' Handles an event from the host. For a data change on a topic, a topic carrying the GhostVCO
    ''' attribute in the checked namespace marks the map as having unpublished edits. Any other
    ''' topic marks it as edited and as having unscanned changes. The event then always goes to the
    ''' selection wrapper, and to the pane only while the pane is visible.
    ''' </summary>
    Friend Sub Notify(ByVal e_Notification As enumMapNotification, Optional ByVal m_Topic As Topic = Nothing)
        Const S_Proc As String = "Notify"

        If e_Notification = enumMapNotification.edn_DataModified AndAlso m_Topic IsNot Nothing Then
            Dim b_PassedThrough As Boolean = True
            ' The namespace test comes first, so the attribute lookup runs only on topics that
            ' carry that namespace.
            If m_Topic.HasAttributesNamespace("http://www.peldelix.com/resultsmanager/3") Then
                If m_Topic("http://www.peldelix.com/resultsmanager/3").HasAttribute("GhostVCO") Then
                    ' Goes through the property, so the flag is also written to the document
                    ' settings.
                    Me.HasUnpublishedEdits = True
                    b_PassedThrough = False
                End If
            End If
            If b_PassedThrough Then
                Me.b__HasBeenEdited = True
                ' Uses the default indexed property. Its setter ignores the index and just raises
                ' the unscanned flag, which a later read with reset true clears.
                Me(False) = True
                b_PassedThrough = False
            End If
        End If
        ' Selection is reached through the property, which creates the wrapper if needed.
        Selection.Notify(e_Notification, m_Topic)
        If o_G.RMPane.Visible Then
            o_G.RMPane.Notify(Me, e_Notification, m_Topic)

        End If
    End Sub
    ''' <summary>
    ''' The first get loads the stored flag, false when absent, and caches it. The setter compares
    ''' against the cached tristate directly, whereas IsShared and ScanJournals compare through
    ''' their getters, which load the setting first.
    ''' </summary>
    Friend Property HasUnpublishedEdits() As Boolean
        Get
            If b__HasUnpublishedEdits = TriState.UseDefault Then
                b__HasUnpublishedEdits = TriState.False
                If Commons.f_ReadDocSetting(m__Document, "UnpublishedEdits", False) Then
                    b__HasUnpublishedEdits = TriState.True
                End If
            End If
            Return Utilities.f_TristateToBool(b__HasUnpublishedEdits)

        End Get
        Set(ByVal Value As Boolean)
            If Value <> Utilities.f_TristateToBool(b__HasUnpublishedEdits) Then
                ' The setting is persisted before the cache is updated, so a failing write leaves
                ' the cache unchanged.
                Commons.p_WriteDocSetting(m__Document, "UnpublishedEdits", Value, False, False)
                b__HasUnpublishedEdits = Utilities.f_BoolToTristate(Value)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Same lazy load and cache as HasUnpublishedEdits, under the setting key Shared.
    ''' </summary>
    Friend Property IsShared() As Boolean
        Get
            If b__IsShared = TriState.UseDefault Then
                b__IsShared = TriState.False
                If Commons.f_ReadDocSetting(m__Document, "Shared", False) Then
                    b__IsShared = TriState.True
                End If

            End If
            Return Utilities.f_TristateToBool(b__IsShared)

        End Get
        Set(ByVal Value As Boolean)
            ' Reading through the getter loads the stored value first, so an unchanged value is
            ' never rewritten.
            If Value = Me.IsShared Then Exit Property

            Commons.p_WriteDocSetting(m__Document, "Shared", Value, False, False)
            b__IsShared = Utilities.f_BoolToTristate(Value)

        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern under the setting key ScanJournals.
    ''' </summary>
    Friend Property ScanJournals() As Boolean
        Get
            If b__ScanJournals = TriState.UseDefault Then
                b__ScanJournals = TriState.False
                If Commons.f_ReadDocSetting(m__Document, "ScanJournals", False) Then
                    b__ScanJournals = TriState.True
                End If

            End If
            Return Utilities.f_TristateToBool(b__ScanJournals)

        End Get
        Set(ByVal Value As Boolean)
            If Value = Me.ScanJournals Then Exit Property

            Commons.p_WriteDocSetting(m__Document, "ScanJournals", Value, False, False)
            b__ScanJournals = Utilities.f_BoolToTristate(Value)

        End Set
    End Property

    Friend Function HasMarkers(Optional ByVal b_Repair As Boolean = False) As Boolean
        ' Only success is cached, so a failed marker setup is tried again on the next call. A
        ' repair (the Add Markers command) runs the setup again regardless.
        If b__HasMarkers = False Or b_Repair Then
            ' A false result also covers any exception thrown during setup, since f_CreateMarkers
            ' catches everything.
            b__HasMarkers = f_CreateMarkers()
        End If

        Return b__HasMarkers

    End Function

    ''' <summary>
    ''' Brings the document's marker groups into the expected shape in a fixed order. It removes the
    ''' Committed and Someday stock icons from other groups, then finds, renames or creates the main
    ''' group and ensures both markers there with current labels. Next it moves the deadline and
    ''' blocking icons into the first single-icon group and repeats the group migration for project
    ''' types with custom icons. Finally it ensures the contexts and areas text-label groups. Each
    ''' step checks before adding, so rerunning does not duplicate markers. It returns true only if
    ''' every step finishes; after an exception, changes already made stay in the document.
    ''' </summary>
    Private Function f_CreateMarkers() As Boolean
        Const S_Proc As String = "f_CreateMarkers"
        Dim b_RetVal As Boolean
        Dim i_Count As Integer
        Dim m_Mmg As MapMarkerGroup
        Dim i_Mm As Integer
        Dim i_Deleted As Integer
        Dim s_Named As String = String.Empty
        Try
            'From an original that included "Committed" and "Someday"

            'If there is a marker group by either name, nuke its markers and change its name
            i_Deleted = 0
            ' Only the first matching marker in the first group outside the main group is deleted.
            ' The inner Exit For stops after one deletion, and i_Deleted, kept across groups, then
            ' ends the outer loop. Leaving right after the delete also avoids indexing past the
            ' shrunken collection.
            For Each m_Mmg In m__Document.MapMarkerGroups
                With m_Mmg
                    If .Name <> My.Resources.T_AppNameShort Then

                        If .Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon Or .Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                            i_Count = .Count
                            For i_Mm = 1 To i_Count
                                If .Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                                    If .Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconCommittedSig) Then
                                        .Item(i_Mm).Delete()
                                        i_Deleted += 1
                                        Exit For
                                    End If

                                End If
                            Next i_Mm

                            If i_Deleted > 0 Then
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next m_Mmg


            i_Deleted = 0
            ' Same single removal for the Someday stock icon.
            For Each m_Mmg In m__Document.MapMarkerGroups
                With m_Mmg
                    If .Name <> My.Resources.T_AppNameShort Then

                        If .Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon Or .Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                            i_Count = .Count
                            For i_Mm = 1 To i_Count
                                If .Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                                    If .Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconSomedaySig) Then
                                        .Item(i_Mm).Delete()
                                        i_Deleted += 1
                                        Exit For
                                    End If

                                End If
                            Next i_Mm

                            If i_Deleted > 0 Then
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next m_Mmg
            m_Mmg = Nothing
            Dim s_Name As String = "ResultManager"
            Dim s_GroupName As String = My.Resources.T_AppNameShort
            ' Scans by index for the first group named either the legacy name or the current short
            ' name. After the loop, s_Named holds the name of the group found, which decides below
            ' whether a rename is needed.
            i_Count = m__Document.MapMarkerGroups.Count
            For i_Mm = 1 To i_Count
                s_Named = m__Document.MapMarkerGroups.Item(i_Mm).Name
                If (s_Named = s_Name) Or (s_Named = s_GroupName) Then
                    m_Mmg = m__Document.MapMarkerGroups(i_Mm)
                    Exit For
                End If
            Next i_Mm

            If m_Mmg Is Nothing Then
                ' No group exists under either name, so a new icon group is added under the
                ' current name.
                m_Mmg = m__Document.MapMarkerGroups.AddIconMarkerGroup(s_GroupName)
            Else
                If s_Named = s_Name Then
                    ' A group found under the legacy name is renamed, so later runs find it by the
                    ' current name.
                    m_Mmg.Name = s_GroupName
                End If

            End If
            'initialize
            i_Deleted = 0
            ' Relabels an existing Committed stock marker if its label differs, or adds one
            ' otherwise. m_Mmg.Count is read on each pass, and the loop exits as soon as a match
            ' is found.
            For i_Mm = 1 To m_Mmg.Count
                With m_Mmg
                    If .Item(i_Mm).Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                        If .Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                            If .Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconCommittedSig) Then
                                If .Item(i_Mm).Label <> My.Resources.T_colCommitted1 Then
                                    .Item(i_Mm).Label = My.Resources.T_colCommitted1
                                End If
                                i_Deleted = 1
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next i_Mm
            If i_Deleted < 1 Then
                m_Mmg.AddStockIconMarker(My.Resources.T_colCommitted1, Utilities.f_StockIconURNtoCode(My.Resources.T_IconCommittedSig))
            End If

            ' The Someday icon gets the T_colCommitted0 label in the same way.
            i_Deleted = 0
            For i_Mm = 1 To m_Mmg.Count
                With m_Mmg
                    If .Item(i_Mm).Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                        If .Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                            If .Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconSomedaySig) Then
                                If .Item(i_Mm).Label <> My.Resources.T_colCommitted0 Then
                                    .Item(i_Mm).Label = My.Resources.T_colCommitted0
                                End If
                                i_Deleted = 1
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next i_Mm
            If i_Deleted < 1 Then
                m_Mmg.AddStockIconMarker(My.Resources.T_colCommitted0, Utilities.f_StockIconURNtoCode(My.Resources.T_IconSomedaySig))
            End If
            'initialize
            i_Deleted = 0
            ' Deletes the first deadline stock marker in each multi-icon group. i_Deleted stays 0
            ' in this loop, so the scan covers every such group.
            For Each m_Mmg In m__Document.MapMarkerGroups
                If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                    i_Count = m_Mmg.Count
                    For i_Mm = 1 To i_Count
                        If m_Mmg.Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                            If m_Mmg.Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconDeadlineSig) Then
                                m_Mmg.Item(i_Mm).Delete()
                                Exit For
                            End If
                        End If
                    Next i_Mm
                    ' If we just converted, we're done with the scan
                    If i_Deleted > 0 Then
                        Exit For
                    End If
                End If
            Next m_Mmg

            i_Deleted = 0

            'Create a deadline marker if it is not there.
            For Each m_Mmg In m__Document.MapMarkerGroups
                ' Only the first single-icon group is used: an existing deadline marker there is
                ' relabelled, otherwise one is added, and the outer loop ends either way. If the
                ' document has no single-icon group, no deadline marker is created.
                If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon Then
                    i_Count = m_Mmg.Count
                    For i_Mm = 1 To i_Count
                        If m_Mmg.Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                            If m_Mmg.Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconDeadlineSig) Then
                                m_Mmg.Item(i_Mm).Label = My.Resources.T_colDeadline1
                                i_Deleted = 1
                                Exit For
                            End If
                        End If
                    Next i_Mm

                    'Do this for the first singe marker we come to
                    If i_Deleted = 0 Then
                        m_Mmg.AddStockIconMarker(My.Resources.T_colDeadline1, Utilities.f_StockIconURNtoCode(My.Resources.T_IconDeadlineSig))

                    End If
                    Exit For
                End If
            Next m_Mmg
            'End of routine
            i_Deleted = 0


            ' Removes the blocking stock icon from every multi-icon group, as for the deadline
            ' icon.
            For Each m_Mmg In m__Document.MapMarkerGroups
                If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                    i_Count = m_Mmg.Count
                    For i_Mm = 1 To i_Count
                        If m_Mmg.Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                            If m_Mmg.Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconBlockingSig) Then
                                m_Mmg.Item(i_Mm).Delete()
                                Exit For
                            End If
                        End If
                    Next i_Mm
                    ' If we just converted, we're done with the scan
                    If i_Deleted > 0 Then
                        Exit For
                    End If
                End If
            Next m_Mmg


            'Create a Excluded marker if it is not there.
            i_Deleted = 0
            ' The blocking icon is then placed in the first single-icon group under the excluded
            ' caption, and relabelled if it is already there.
            For Each m_Mmg In m__Document.MapMarkerGroups
                If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon Then
                    i_Count = m_Mmg.Count
                    For i_Mm = 1 To i_Count
                        If m_Mmg.Item(i_Mm).Icon.Type = MmIconType.mmIconTypeStock Then
                            If m_Mmg.Item(i_Mm).Icon.StockIcon = Utilities.f_StockIconURNtoCode(My.Resources.T_IconBlockingSig) Then
                                m_Mmg.Item(i_Mm).Label = My.Resources.T_IconExcludedCaption
                                i_Deleted = 1
                                Exit For
                            End If
                        End If
                    Next i_Mm

                    'Do this for the first singe marker we come to
                    If i_Deleted = 0 Then
                        m_Mmg.AddStockIconMarker(My.Resources.T_IconExcludedCaption, Utilities.f_StockIconURNtoCode(My.Resources.T_IconBlockingSig))

                    End If
                    Exit For
                End If
            Next m_Mmg

            'End of routine

            ' ************ Fix the project type marker **********************

            'If there is a marker group by either named "ResultManagerProjects" or "* Type" nuke its markers and change its name to "*Type"

            s_Name = "ResultManagerProjects"
            ' The project type group's current name is the short name and the type word joined by
            ' a space; s_Name now holds its legacy name.
            s_GroupName = String.Format("{0} {1}", My.Resources.T_AppNameShort, My.Resources.T_Q_vco_Type)
            i_Deleted = 0
            ' Outside the project type group, under either of its names, this deletes the first
            ' custom project icon found and then stops the whole scan. Custom icons are matched by
            ' signature rather than by stock code.
            For Each m_Mmg In m__Document.MapMarkerGroups
                'Skip our own group; we'll use that one.
                s_Named = m_Mmg.Name
                If (s_Named <> s_Name) And (s_Named <> s_GroupName) Then

                    If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon Or m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                        i_Count = m_Mmg.Count
                        For i_Mm = 1 To i_Count
                            If m_Mmg.Item(i_Mm).Icon.Type = MmIconType.mmIconTypeCustom Then
                                If m_Mmg.Item(i_Mm).Icon.CustomIconSignature = My.Resources.T_IconProjectSig Then
                                    m_Mmg.Item(i_Mm).Delete()
                                    i_Deleted += 1
                                End If
                                If i_Deleted > 0 Then
                                    Exit For
                                End If
                            End If
                        Next i_Mm

                        If i_Deleted > 0 Then
                            Exit For
                        End If
                    End If
                End If
            Next m_Mmg

            i_Deleted = 0
            ' Same single removal for the subproject custom icon.
            For Each m_Mmg In m__Document.MapMarkerGroups
                'Skip our own group; we'll use that one.
                s_Named = m_Mmg.Name
                If (s_Named <> s_Name) And (s_Named <> s_GroupName) Then
                    If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeSingleIcon Or m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                        i_Count = m_Mmg.Count
                        For i_Mm = 1 To i_Count
                            If m_Mmg.Item(i_Mm).Icon.Type = MmIconType.mmIconTypeCustom Then
                                If m_Mmg.Item(i_Mm).Icon.CustomIconSignature = My.Resources.T_IconSubprojectSig Then
                                    m_Mmg.Item(i_Mm).Delete()
                                    i_Deleted += 1
                                End If
                                If i_Deleted > 0 Then
                                    Exit For
                                End If
                            End If
                        Next i_Mm
                        If i_Deleted > 0 Then
                            Exit For
                        End If
                    End If
                End If
            Next m_Mmg

            'End of routine

            ' *************** End of Fix the project type marker *************************************


            m_Mmg = Nothing
            i_Count = m__Document.MapMarkerGroups.Count
            For i_Mm = 1 To i_Count
                s_Named = m__Document.MapMarkerGroups.Item(i_Mm).Name
                ' s_Name and s_GroupName now hold the project type names, so this finds, renames or
                ' creates the project type group, not the main group.
                If (s_Named = s_Name) Or (s_Named = s_GroupName) Then
                    m_Mmg = m__Document.MapMarkerGroups(i_Mm)
                    Exit For
                End If
            Next i_Mm

            ' Created or renamed in the same way as the main group above.
            If m_Mmg Is Nothing Then
                m_Mmg = m__Document.MapMarkerGroups.AddIconMarkerGroup(s_GroupName)
            Else
                If s_Named = s_Name Then
                    m_Mmg.Name = s_GroupName
                End If

            End If

            'Initialize
            i_Deleted = 0
            ' Ensures the project marker by relabelling an existing custom project icon, or else
            ' adding one whose image file is combined with the ribbon image base folder.
            For i_Mm = 1 To m_Mmg.Count
                With m_Mmg
                    If .Item(i_Mm).Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                        If .Item(i_Mm).Icon.Type = MmIconType.mmIconTypeCustom Then
                            If .Item(i_Mm).Icon.CustomIconSignature = My.Resources.T_IconProjectSig Then
                                If .Item(i_Mm).Label <> My.Resources.T_colProjTypeProject Then
                                    .Item(i_Mm).Label = My.Resources.T_colProjTypeProject
                                End If
                                i_Deleted = 1
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next i_Mm

            If i_Deleted = 0 Then
                m_Mmg.AddCustomIconMarker(My.Resources.T_colProjTypeProject, _
                                          IO.Path.Combine(Ribbon.f_ImageBase, My.Resources.T_IconProjectFile))
            End If

            ' Same for the subproject marker and its image file.
            i_Deleted = 0
            For i_Mm = 1 To m_Mmg.Count
                With m_Mmg
                    If .Item(i_Mm).Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon Then
                        If .Item(i_Mm).Icon.Type = MmIconType.mmIconTypeCustom Then
                            If .Item(i_Mm).Icon.CustomIconSignature = My.Resources.T_IconSubprojectSig Then
                                If .Item(i_Mm).Label <> My.Resources.T_colProjTypeSubproject Then
                                    .Item(i_Mm).Label = My.Resources.T_colProjTypeSubproject
                                End If
                                i_Deleted = 1
                                Exit For
                            End If
                        End If
                    End If
                End With
            Next i_Mm

            If i_Deleted = 0 Then
                m_Mmg.AddCustomIconMarker(My.Resources.T_colProjTypeSubproject, _
                                          IO.Path.Combine(Ribbon.f_ImageBase, My.Resources.T_IconSubprojectFile))
            End If
            ' This reset matters: the contexts search below assigns m_Mmg only on a match and
            ' tests Is Nothing afterwards.
            m_Mmg = Nothing

            ' ******************** End of fix project type marker **************************

            'Create the contexts markers
            s_Name = My.Resources.T_AssetNameContexts
            ' Matches a text-label group by name ignoring case, so a group whose name differs only
            ' in case is reused instead of a second group being added.
            For i_Mm = 1 To m__Document.MapMarkerGroups.Count
                If m__Document.MapMarkerGroups.Item(i_Mm).Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel Then
                    If String.Compare(m__Document.MapMarkerGroups.Item(i_Mm).Name, s_Name, True) = 0 Then
                        m_Mmg = m__Document.MapMarkerGroups.Item(i_Mm)
                        Exit For
                    End If
                End If
            Next i_Mm
            If m_Mmg Is Nothing Then
                m_Mmg = m__Document.MapMarkerGroups.AddTextLabelMarkerGroup(s_Name)
            End If
            ' Turning off mutual exclusion lets a topic carry several context labels at once.
            m_Mmg.MutuallyExclusive = False
            ' Cleared again so the areas search starts from Nothing.
            m_Mmg = Nothing


            'Create the Areas markers
            s_Name = My.Resources.T_AssetNameAreas
            For i_Mm = 1 To m__Document.MapMarkerGroups.Count
                If m__Document.MapMarkerGroups.Item(i_Mm).Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel Then
                    If String.Compare(m__Document.MapMarkerGroups.Item(i_Mm).Name, s_Name, True) = 0 Then
                        m_Mmg = m__Document.MapMarkerGroups.Item(i_Mm)
                        Exit For
                    End If
                End If
            Next i_Mm
            If m_Mmg Is Nothing Then
                m_Mmg = m__Document.MapMarkerGroups.AddTextLabelMarkerGroup(s_Name)
            End If
            ' Several area labels per topic are allowed, as with contexts.
            m_Mmg.MutuallyExclusive = False
            'Initialization

            i_Deleted = 0
            ' Adds the in-tray label to the areas group unless a label matching it, ignoring case,
            ' is already there.
            For i_Mm = 1 To m_Mmg.Count
                If m_Mmg.Item(i_Mm).Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel Then
                    If String.Compare(m_Mmg.Item(i_Mm).Label, My.Resources.T_AssetNameInTray, True) = 0 Then
                        i_Deleted = 1
                        Exit For
                    End If
                End If
            Next i_Mm
            If i_Deleted = 0 Then
                m_Mmg.AddTextLabelMarker(My.Resources.T_AssetNameInTray)
            End If

            b_RetVal = True
        Catch ex As Exception
            ' Any failure, whether from a host call or a resource lookup, ends setup here with
            ' false, and HasMarkers retries on its next call.
            b_RetVal = False
        End Try
        m_Mmg = Nothing
        f_CreateMarkers = b_RetVal
    End Function


    ''' <summary>
    ''' Copies every label of the document's mandatory resource marker group into the resources
    ''' asset dictionary. It exits quietly when the document is missing or the resources dictionary
    ''' check fails. An exception during the copy is swallowed, so labels added before it remain.
    ''' </summary>
    Friend Sub ImportResources()
        Const S_Proc As String = "ImportResources"
        'Cope with a brand spanking new document where we are not even sure it has a name.

        Dim m_Mmg As MapMarkerGroup
        Dim m_Mm As MapMarker
        If m__Document Is Nothing Then Exit Sub

        If Not o_G.AssetDictionaries(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources) Then Exit Sub

        Try
            m_Mmg = m__Document.MapMarkerGroups.GetMandatoryMarkerGroup(MmMapMarkerGroupType.mmMapMarkerGroupTypeResource)
            If m_Mmg IsNot Nothing Then
                For Each m_Mm In m_Mmg
                    o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources).Add(m_Mm.Label)
                Next m_Mm

            End If
        Catch ex As Exception
        End Try

        m_Mm = Nothing
        m_Mmg = Nothing
    End Sub

    ''' <summary>
    ''' Copies the labels of the first text-label group named like the contexts asset, ignoring
    ''' case, into the contexts dictionary; later groups with the same name are skipped. Errors are
    ''' swallowed as in ImportResources.
    ''' </summary>
    Friend Sub ImportContexts()
        Const S_Proc As String = "ImportContexts"
        'Cope with a brand spanking new document where we are not even sure it has a name.

        Dim m_Mmg As MapMarkerGroup
        Dim m_Mm As MapMarker
        If m__Document Is Nothing Then Exit Sub

        If Not o_G.AssetDictionaries(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts) Then Exit Sub

        Try
            For Each m_Mmg In m__Document.MapMarkerGroups
                If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel Then
                    If String.Compare(m_Mmg.Name, My.Resources.T_AssetNameContexts, True) = 0 Then
                        For Each m_Mm In m_Mmg
                            o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts).Add(m_Mm.Label)
                        Next m_Mm
                        Exit For
                    End If
                End If
            Next m_Mmg

        Catch ex As Exception
        End Try

        m_Mm = Nothing
        m_Mmg = Nothing
    End Sub


    ''' <summary>
    ''' Same as ImportContexts, for the areas group and the areas dictionary.
    ''' </summary>
    Friend Sub ImportAreas()
        Const S_Proc As String = "ImportAreas"
        'Cope with a brand spanking new document where we are not even sure it has a name.

        Dim m_Mmg As MapMarkerGroup
        Dim m_Mm As MapMarker
        If m__Document Is Nothing Then Exit Sub

        If Not o_G.AssetDictionaries(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas) Then Exit Sub

        Try
            For Each m_Mmg In m__Document.MapMarkerGroups
                If m_Mmg.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel Then
                    If String.Compare(m_Mmg.Name, My.Resources.T_AssetNameAreas, True) = 0 Then
                        For Each m_Mm In m_Mmg
                            o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas).Add(m_Mm.Label)
                        Next m_Mm
                        Exit For
                    End If
                End If
            Next m_Mmg

        Catch ex As Exception
        End Try

        m_Mm = Nothing
        m_Mmg = Nothing
    End Sub

    ''' <summary>
    ''' True after any ordinary data edit reported through Notify since this object was created.
    ''' </summary>
    Friend ReadOnly Property HasBeenEdited() As Boolean
        Get
            HasBeenEdited = b__HasBeenEdited
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property. Reading with b_ResetOnRead true returns the flag and clears it, so
    ''' each raised flag is reported once to a reader that resets. Reading with false only peeks, as
    ''' Dump does. The setter ignores the argument.
    ''' </summary>
    Default Friend Property HasUnscannedChanges(ByVal b_ResetOnRead As Boolean) As Boolean
        Get
            Dim b_RetVal As Boolean
            b_RetVal = b__HasUnscannedChanges
            If b_ResetOnRead Then
                'the.. reset..
                b__HasUnscannedChanges = False
            End If


            HasUnscannedChanges = b_RetVal
        End Get

        Set(ByVal Value As Boolean)
            b__HasUnscannedChanges = Value
        End Set
    End Property


    ''' <summary>
    ''' Appends HTML table rows describing this map to sb_Dump. When s_Header is not empty, a title
    ''' row and a row of column captions come first, followed by one row of values.
    ''' </summary>
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder, _
                    ByVal s_Header As String)

        Dim s_TRColsEnum As String = ""
        Dim s_TRCols As String = ""
        Dim s_TDCols() As String = New String() {}
        Dim i_Col As Integer
        Dim i_Max As Integer

        ' With five enum members, i_Max is 4, so s_TRCols becomes a row of four cells holding the
        ' placeholders {1} to {4}.
        i_Max = System.Enum.GetValues(GetType(enumDVN)).Length - 1

        s_TRCols &= "<tr>"
        For i_Col = 1 To i_Max
            s_TRCols &= "<td valign=""top"">{" & i_Col.ToString & "}</td>"
        Next i_Col
        s_TRCols &= "</tr>"

        ' The title row spans i_Max columns and uses placeholder {0}, which is why slot 0 of
        ' s_TDCols holds the header text.
        s_TRColsEnum = "<tr><td colspan=" & i_Max.ToString & ">{" & 0.ToString & "}</td></tr>" & vbCrLf & s_TRCols

        ReDim s_TDCols(0 To i_Max)

        If s_Header.Length > 0 Then
            s_TDCols(0) = String.Format("<b>{0}</b>", s_Header)
            s_TDCols(enumDVN.DocumentName) = String.Format("<b>{0}</b>", "Doc Name")
            s_TDCols(enumDVN.DashDest) = String.Format("<b>{0}</b>", "Dash Dest")
            s_TDCols(enumDVN.UnpublishedChanges) = String.Format("<b>{0}</b>", "Unpublished edits")
            s_TDCols(enumDVN.UnscannedChanges) = String.Format("<b>{0}</b>", "Unscanned changes")

            ' The string array fills {0} to {4} with the title and the four captions.
            sb_Dump.AppendLine(String.Format(s_TRColsEnum, s_TDCols))
        End If

        ' Blanks every slot, so the value row shows a non-breaking space wherever nothing is set.
        For i_Col = 0 To i_Max
            s_TDCols(i_Col) = "&nbsp;"
        Next i_Col

        With Me
            s_TDCols(enumDVN.DocumentName) = String.Format("{0}", .Document.Name.ToString)
            s_TDCols(enumDVN.DashDest) = String.Format("{0}", .DashDestination.ToString)
            s_TDCols(enumDVN.UnpublishedChanges) = String.Format("{0}", .HasUnpublishedEdits.ToString)
            ' Peeks with false so that dumping does not clear the pending unscanned flag.
            s_TDCols(enumDVN.UnscannedChanges) = String.Format("{0}", .HasUnscannedChanges(False).ToString)
            ' The value row uses s_TRCols, which has no {0}, so slot 0 is not shown.
            sb_Dump.AppendLine(String.Format(s_TRCols, s_TDCols))

        End With

    End Sub 'Dump

#End Region 'METHODS

End Class 'clsMap 
