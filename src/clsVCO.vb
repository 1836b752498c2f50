' Holds one record parsed from a source document, typed as journal, action, subproject or project.
' It moves that record between memory, SQLite rows, an XML string and an HTML debug dump.
' Priority, Committed and the start and end dates each keep an explicit value and a raw value:
' reads prefer the explicit one, then the raw one, then a default, and the Has* properties say
' whether anything resolved. SQLExport queues REPLACE statements on the source document, while
' SQLImport, ImportSQLField and SQLValidateField read and compare reader columns by name. Asset
' links live in a lazily created clsVCOAssets that shares the asset table given at construction.
Imports enumType = ResultsManager3.clsAsset.enumType, enumFormat = ResultsManager3.clsAsset.enumFormat, enumRole = ResultsManager3.clsAsset.enumRole

''' <summary>
''' Release instances with Destroy, which also tears down the owned ghost VCO and asset-link
''' collection. Many getters cache on first read, so reading a property can change internal state.
''' </summary>
Friend Class clsVCO
    Private Const T_DefText As String = ""
    ''' <summary>
    ''' -1 marks "no percent complete". The setter accepts it alongside 0 to 100, HasPercentComplete
    ''' tests against it, and VCOType only promotes a record beyond Journal when the stored value
    ''' differs from it.
    ''' </summary>
    Private Const N_DefPercentComplete As Integer = -1

    ''' <summary>
    ''' Both priority setters accept 1 to 10. HasPriority and the Priority getter treat only 1 to 9
    ''' as set, so 10 also serves as "no priority" and both priority fields start at it.
    ''' </summary>
    Friend Const N_HighestPriority As Integer = 1
    Friend Const N_LowestPriority As Integer = 10
    Private Const N_NoInt As Integer = -999

    ''' <summary>
    ''' In Visual Basic, Nothing assigned to a Boolean is False, so each of these defaults is False.
    ''' </summary>
    Private Const B_DefCommitted As Boolean = Nothing
    Private Const B_DefReadOnly As Boolean = Nothing
    Private Const B_DefDeadline As Boolean = Nothing
    Private Const B_DefNextAction As Boolean = Nothing

    ''' <summary>
    ''' Cell indexes for the rows Dump writes. Header is the spanning caption cell and each later
    ''' member is one table column. Dump sizes its arrays and templates from the member count.
    ''' </summary>
    Private Enum enumDVN
        Header = 0
        DocumentGuid
        Guid
        Name
        NextAction
        TaskPercent
        TaskPriority
        Committed
        TaskStartDate
        TaskDueDate
        TaskResources
        TaskPredecessorGuids
        TaskSuccessorGuids
        HyperlinkUrls
    End Enum
    ''' <summary>
    ''' These numbers are what SQLExport and f_WriteXML store for vco_type, and what ImportSQLField
    ''' and SQLValidateField compare with, so existing values must not be renumbered.
    ''' </summary>
    Friend Enum enumVCOType
        vct_None = 0
        vct_Journal = 1
        vct_Action = 2
        vct_Subproject = 3
        vct_Project = 4
    End Enum

    ''' <summary>
    ''' Either may be Nothing. The document can be resolved later from i__SourceDocID through the
    ''' SourceDoc getter, and the asset table is handed to every clsVCOAssets and ghost VCO this
    ''' object creates.
    ''' </summary>
    Private o__SourceDoc As clsSourceDoc = Nothing
    Private o__Assets As clsAssets = Nothing


    '##### Private database-related fields
    Private i__SourceDocID As Integer = Nothing
    ''' <summary>
    ''' This field and the two beside it cache the document's ID, path and type, so they hold values
    ''' even when only database or XML data was loaded. Zero, an empty string and the enum's zero
    ''' value mean "not yet known" and trigger a lookup on the next read.
    ''' </summary>
    Private s__SourceDocPath As String = String.Empty
    Private e__SourceDocType As enumDocumentType = Nothing


    ''' <summary>
    ''' When a document is given without an asset table, the document's own table is taken. In every
    ''' other case o_Assets is used as passed, even when it is Nothing, which is how GhostVCO builds
    ''' its companion with no document.
    ''' </summary>
    Friend Sub New(o_SourceDoc As clsSourceDoc, o_Assets As clsAssets)
        ' Constructor.

        o__SourceDoc = o_SourceDoc

        ' The condition uses And, so both halves are always evaluated; the inner IsNot test only
        ' guards the member access.
        If o_SourceDoc IsNot Nothing And o_Assets Is Nothing Then

            If o__SourceDoc IsNot Nothing Then
                'Do not use SourceDoc.HasAssets() here.
                o__Assets = o__SourceDoc.Assets

            End If

        Else
            o__Assets = o_Assets

        End If

    End Sub                                     'New
    ''' <summary>
    ''' Lists are emptied, then the ghost VCO and the asset-link collection are destroyed
    ''' recursively. Only after that are the asset table and source document references dropped;
    ''' those two are not destroyed, since this object only holds references to them. Avoid
    ''' properties afterwards, because lazy getters such as VCOAssets would quietly build new empty
    ''' objects.
    ''' </summary>
    Friend Sub Destroy()
        ' Destroys this instance.

        '- Remove references.

        'Task hierarchy
        If k__TaskPredecessorsGuids IsNot Nothing Then
            k__TaskPredecessorsGuids.Clear()
            k__TaskPredecessorsGuids = Nothing
        End If
        If k__TaskSuccessorsGuids IsNot Nothing Then
            k__TaskSuccessorsGuids.Clear()
            k__TaskSuccessorsGuids = Nothing
        End If

        If o__GhostVCO IsNot Nothing Then
            o__GhostVCO.Destroy()
            o__GhostVCO = Nothing
        End If

        If o__VCOAssets IsNot Nothing Then
            o__VCOAssets.Destroy()
            o__VCOAssets = Nothing
        End If

        o__Assets = Nothing

        o__SourceDoc = Nothing

    End Sub                                     'Destroy
    ''' <summary>
    ''' Resolves the document from the global source-document collection when only the ID is known,
    ''' for example after SQL or XML import. With neither a document nor a nonzero ID it returns
    ''' Nothing without any lookup.
    ''' </summary>
    Friend Property SourceDoc As clsSourceDoc
        Get
            If o__SourceDoc Is Nothing AndAlso i__SourceDocID <> Nothing Then
                '### Note: This can't be in a Sub New() because Connection is not known at that time.
                o__SourceDoc = ConnectFunctions.o_G.SourceDocs(i__SourceDocID)
            End If

            Return o__SourceDoc
        End Get
        Set(value As clsSourceDoc)
            o__SourceDoc = value
        End Set
    End Property


#Region "   Primary Key"
    '################################################
    '###### Primary Key
    Friend Property PrimaryKey As Integer
        Get
            Return i__PrimaryKey
        End Get
        Set(value As Integer)
            i__PrimaryKey = value
        End Set
    End Property
    Private i__PrimaryKey As Integer = Nothing
#End Region
#Region "   Source Doc Database fields"
    '################################################
    '###### Source Doc Database fields
    Friend Property SourceDocID As Integer
        Get
            ' Zero means unknown, so the ID is taken from the document once and cached. There is
            ' no loop between the two getters: with a zero ID the SourceDoc getter skips its
            ' lookup and returns the stored reference.
            If i__SourceDocID = Nothing AndAlso SourceDoc IsNot Nothing Then
                i__SourceDocID = SourceDoc.DocumentID
            End If
            Return i__SourceDocID
        End Get
        Set(value As Integer)
            i__SourceDocID = value
        End Set
    End Property
    Friend Property SourceDocPath As String
        Get
            ' The document's path is cached the first time it is read while empty. A path set
            ' explicitly, as p_ReadXML does, is returned without consulting the document.
            If Not (s__SourceDocPath.Length > 0) AndAlso SourceDoc IsNot Nothing Then
                s__SourceDocPath = SourceDoc.FilePath
            End If
            Return s__SourceDocPath
        End Get
        Set(value As String)
            s__SourceDocPath = value
        End Set
    End Property
    Friend Property SourceDocType As enumDocumentType
        Get
            ' Reads the field o__SourceDoc rather than the SourceDoc property, so the type is only
            ' filled from a document already attached and never triggers the ID-based lookup.
            If e__SourceDocType = Nothing AndAlso o__SourceDoc IsNot Nothing Then
                e__SourceDocType = o__SourceDoc.DocumentType
            End If
            Return e__SourceDocType
        End Get
        Set(value As enumDocumentType)
            e__SourceDocType = value
        End Set
    End Property
#End Region
#Region "   VCOGuid"
    '################################################
    '###### VCOGuid
    Friend ReadOnly Property HasVCOGuid As Boolean
        Get
            HasVCOGuid = VCOGuid <> System.Guid.Empty
        End Get
    End Property
    Friend Property VCOGuid As System.Guid
        Get
            Return k__VCOGuid
        End Get
        Set(value As System.Guid)
            k__VCOGuid = value
        End Set
    End Property
    Private k__VCOGuid As System.Guid = Nothing
#End Region
#Region "   Project Guid"
    '################################################
    '###### Project Guid
    Friend ReadOnly Property HasProjectGuid As Boolean
        Get
            HasProjectGuid = ProjectGuid <> System.Guid.Empty
        End Get
    End Property
    Friend Property ProjectGuid As System.Guid
        Get
            ' A project record with no stored project guid derives one from its own VCOGuid
            ' through f_DisambiguateGuid and caches it. Other types return whatever was set, or
            ' the empty guid. Reading VCOType here may run its canonicalization first, and
            ' SourceDocID must already be correct because it feeds the derivation.
            If k__ProjectGuid = System.Guid.Empty AndAlso VCOType = enumVCOType.vct_Project Then
                k__ProjectGuid = f_DisambiguateGuid(VCOGuid)
            End If
            Return k__ProjectGuid
        End Get
        Set(value As System.Guid)
            k__ProjectGuid = value
        End Set
    End Property
    Private k__ProjectGuid As System.Guid = Nothing
#End Region
#Region "   Subproject Guid"
    '################################################
    '###### Subproject Guid
    Friend ReadOnly Property HasSubprojectGuid As Boolean
        Get
            HasSubprojectGuid = SubprojectGuid <> System.Guid.Empty
        End Get
    End Property
    Friend Property SubprojectGuid As System.Guid
        Get
            ' Same derivation as ProjectGuid, applied to subproject records. A value stored by
            ' import or the setter always wins over the derived one.
            If k__SubprojectGuid = System.Guid.Empty AndAlso VCOType = clsVCO.enumVCOType.vct_Subproject Then
                k__SubprojectGuid = f_DisambiguateGuid(VCOGuid)
            End If
            Return k__SubprojectGuid
        End Get
        Set(value As System.Guid)
            k__SubprojectGuid = value
        End Set
    End Property
    Private k__SubprojectGuid As System.Guid = Nothing
#End Region

    Private Function f_DisambiguateGuid(k_Guid As System.Guid) As System.Guid
        ' Since a given project or subproject in a MindManager document only has a single guid, irrespective of the day, the 
        ' project and subproject guids used in vco records to link the projects and subprojects to contextual collector actions
        ' need to be converted so that the actions in each day have a unique guid that does not conflict with the project or
        ' subproject guid or the guid of the action in any other document and does not change day-to-day.
        '
        ' We handle it by calculating a new guid for the project or subproject from the project or subproject guid and the 
        ' source document ID of the source document being analyzed.

        Dim a_Bytes() As Byte = k_Guid.ToByteArray
        ' BitConverter yields the four bytes of the Integer ID in the machine's byte order, so
        ' only the first four of the sixteen guid bytes change. Example: ID 1 on a little-endian
        ' machine gives 01 00 00 00, which flips the lowest bit of the first guid byte and leaves
        ' the rest alone. XOR is its own inverse, so applying the same ID twice returns the
        ' original guid.
        Dim a_DocIDBytes() As Byte = BitConverter.GetBytes(SourceDocID)
        For i_Index As Integer = 0 To a_Bytes.Length - 1
            ' Stops once the four ID bytes are used up; without this guard index 4 would run past
            ' the shorter array.
            If i_Index > a_DocIDBytes.Length - 1 Then Exit For
            a_Bytes(i_Index) = a_Bytes(i_Index) Xor a_DocIDBytes(i_Index)
        Next
        k_Guid = New System.Guid(a_Bytes)

        f_DisambiguateGuid = k_Guid
    End Function


#Region "   VCO Type"
    '################################################
    '###### VCO Type
    Private e__Type As enumVCOType = Nothing    'Determined during load. This is the canonical field.
    ''' <summary>
    ''' The getter canonicalizes once. A zero type becomes Journal, or Action when a percent
    ''' complete is set, and an Action is upgraded to Subproject or Project when the provisional
    ''' type says so. Example: percent 0 with provisional Project yields Project, while no percent
    ''' with provisional Project yields Journal. The result is cached, so this getter never returns
    ''' vct_None, and later sets change nothing until ImportSQLField clears the cached type.
    ''' </summary>
    Friend Property VCOType As enumVCOType
        Get
            If e__Type = Nothing Then
                'This means we need to canonicalize.
                e__Type = enumVCOType.vct_Journal
                If HasPercentComplete Then
                    e__Type = enumVCOType.vct_Action
                    If e__ProvisionalType = enumVCOType.vct_Subproject Then
                        e__Type = enumVCOType.vct_Subproject
                    ElseIf e__ProvisionalType = enumVCOType.vct_Project Then
                        e__Type = enumVCOType.vct_Project
                    End If
                End If
            End If
            Return e__Type
        End Get
        Set(value As enumVCOType)
            ' Only the provisional field is written. It matters solely if the canonical type is
            ' still zero at the next read.
            e__ProvisionalType = value
        End Set
    End Property
    Private e__ProvisionalType As enumVCOType = Nothing 'This can be set on load, but is only an interim field.
#End Region
#Region "   VCOREADONLY"
    '################################################
    '###### VCOREADONLY
    Friend Property VCOReadOnly As Boolean
        Get
            Return b__ReadOnly
        End Get
        Set(value As Boolean)
            b__ReadOnly = value
        End Set
    End Property
    Private b__ReadOnly As Boolean = Nothing
#End Region
#Region "   Priority"
    '################################################
    '###### Priority
    Friend ReadOnly Property HasPriority As Boolean
        Get
            ' True for 1 to 9. The lowest priority, 10, counts as unset because both priority
            ' fields default to it.
            HasPriority = Priority >= N_HighestPriority And Priority < N_LowestPriority
        End Get
    End Property
    ''' <summary>
    ''' Prefers the explicit value when it is 1 to 9, otherwise returns the raw value. Example: raw
    ''' 3 with explicit 10 returns 3, and raw 3 with explicit 2 returns 2. The setter silently
    ''' ignores values outside 1 to 10, so a rejected set leaves the old value readable.
    ''' </summary>
    Friend Property Priority As Integer
        Get
            If i__Priority >= N_HighestPriority And i__Priority < N_LowestPriority Then
                Priority = i__Priority
            Else
                Priority = i__PriorityRaw
            End If
        End Get
        Set(value As Integer)
            If value >= N_HighestPriority And value <= N_LowestPriority Then i__Priority = value
        End Set
    End Property
    Private i__Priority As Integer = N_LowestPriority
    Friend ReadOnly Property HasPriorityRaw As Boolean
        Get
            HasPriorityRaw = N_HighestPriority <= Priority And PriorityRaw < N_LowestPriority
        End Get
    End Property
    ''' <summary>
    ''' Holds the priority as read from the document. Like Priority it ignores values outside 1 to
    ''' 10 and starts at 10.
    ''' </summary>
    Friend Property PriorityRaw As Integer
        Get
            Return i__PriorityRaw
        End Get
        Set(value As Integer)
            If value >= N_HighestPriority And value <= N_LowestPriority Then i__PriorityRaw = value
        End Set
    End Property
    Private i__PriorityRaw As Integer = N_LowestPriority
#End Region
#Region "   Committed"
    '################################################
    '###### Committed
    Friend ReadOnly Property HasCommitted As Boolean
        Get
            ' True when either the explicit or the raw flag was set, not only the explicit one.
            ' SQLExport uses it to decide whether to write vco_committed.
            HasCommitted = b__Committed <> TriState.UseDefault Or HasCommittedRaw
        End Get
    End Property
    ''' <summary>
    ''' Resolves the explicit field, then the raw field, then the False default. The tri-state
    ''' fields let "never set" differ from a stored False, which a plain Boolean cannot express.
    ''' Example: with the explicit field still UseDefault and the raw field holding a value, the raw
    ''' value is returned.
    ''' </summary>
    Friend Property Committed As Boolean
        Get
            If b__Committed <> TriState.UseDefault Then
                Committed = f_TristateToBool(b__Committed)
            ElseIf b__CommittedRaw <> TriState.UseDefault Then
                Committed = f_TristateToBool(b__CommittedRaw)
            Else
                Committed = B_DefCommitted
            End If

        End Get
        Set(value As Boolean)
            b__Committed = f_BoolToTristate(value)
        End Set
    End Property
    Private b__Committed As TriState = TriState.UseDefault 'Only set explicitly if it differs from the raw value.
    Friend ReadOnly Property HasCommittedRaw As Boolean
        Get
            HasCommittedRaw = b__CommittedRaw <> TriState.UseDefault
        End Get
    End Property
    ''' <summary>
    ''' Reads False when unset, so use HasCommittedRaw to tell an unset flag from a stored False.
    ''' </summary>
    Friend Property CommittedRaw As Boolean
        Get
            If b__CommittedRaw <> TriState.UseDefault Then
                CommittedRaw = f_TristateToBool(b__CommittedRaw)
            Else
                CommittedRaw = B_DefCommitted
            End If

        End Get
        Set(value As Boolean)
            b__CommittedRaw = f_BoolToTristate(value)
        End Set
    End Property
    Private b__CommittedRaw As TriState = TriState.UseDefault
#End Region
#Region "   Deadline"
    '################################################
    '###### Deadline
    Friend Property Deadline As Boolean
        Get
            Return b__Deadline
        End Get
        Set(value As Boolean)
            b__Deadline = value
        End Set
    End Property
    Private b__Deadline As Boolean = B_DefDeadline
#End Region
#Region "   Start / End Dates"
    '################################################
    '###### Start / End Dates
    Friend ReadOnly Property HasDTStart As Boolean
        Get
            ' 1 January 1900 is the "no date" marker for all four date fields. The Has* tests,
            ' SQLExport and f_WriteXML rely on it, so a real date equal to it is treated as
            ' absent.
            HasDTStart = DTStart <> #1/1/1900#
        End Get
    End Property
    Friend Property DTStart As Date
        Get
            ' Explicit date first, then the raw date, then the marker. The setter stores any
            ' value, so assigning the marker clears the explicit date and reads fall back to the
            ' raw one.
            If d__DTStart <> #1/1/1900# Then
                DTStart = d__DTStart
            ElseIf d__DTStartRaw <> #1/1/1900# Then
                DTStart = d__DTStartRaw
            Else
                DTStart = #1/1/1900#
            End If
        End Get
        Set(value As Date)
            d__DTStart = value
        End Set
    End Property
    Private d__DTStart As Date = #1/1/1900#
    Friend ReadOnly Property HasDTStartRaw As Boolean
        Get
            HasDTStartRaw = DTStartRaw <> #1/1/1900#
        End Get
    End Property
    Friend Property DTStartRaw As Date
        Get
            Return d__DTStartRaw
        End Get
        Set(value As Date)
            d__DTStartRaw = value
        End Set
    End Property
    Private d__DTStartRaw As Date = #1/1/1900#


    Friend ReadOnly Property HasDTEnd As Boolean
        Get
            HasDTEnd = DTEnd <> #1/1/1900#
        End Get
    End Property
    ''' <summary>
    ''' Resolves exactly like DTStart: explicit end date, else raw end date, else the 1900 marker.
    ''' </summary>
    Friend Property DTEnd As Date
        Get
            If d__DTEnd <> #1/1/1900# Then
                DTEnd = d__DTEnd
            ElseIf d__DTEndRaw <> #1/1/1900# Then
                DTEnd = d__DTEndRaw
            Else
                DTEnd = #1/1/1900#
            End If
        End Get
        Set(value As Date)
            d__DTEnd = value
        End Set
    End Property
    Private d__DTEnd As Date = #1/1/1900#
    Friend ReadOnly Property HasDTEndRaw As Boolean
        Get
            HasDTEndRaw = DTEndRaw <> #1/1/1900#
        End Get
    End Property
    Friend Property DTEndRaw As Date
        Get
            Return d__DTEndRaw
        End Get
        Set(value As Date)
            d__DTEndRaw = value
        End Set
    End Property
    Private d__DTEndRaw As Date = #1/1/1900#
#End Region
#Region "   Recurring Task"
    '################################################
    '###### Recurring Task
    Friend Property RTPeriod As Integer
        Get
            Return i__RTPeriod
        End Get
        Set(value As Integer)
            i__RTPeriod = value
        End Set
    End Property
    Private i__RTPeriod As Integer = 0
    Friend Property RTInterval As enumRecurringTaskInterval
        Get
            Return e__RTInterval
        End Get
        Set(value As enumRecurringTaskInterval)
            e__RTInterval = value
        End Set
    End Property
    Private e__RTInterval As enumRecurringTaskInterval = Nothing
    Friend ReadOnly Property IsRecurring As Boolean
        Get
            ' A task counts as recurring only when the period is positive and an interval is set.
            ' Export, XML and the ordering summary all key off this, so a period without an
            ' interval is neither written nor shown.
            IsRecurring = RTPeriod > Nothing And RTInterval <> Nothing
        End Get
    End Property
#End Region
#Region "   Summary"
    '################################################
    '###### Summary
    Friend Property Summary As String
        Get
            Return s__Summary
        End Get
        Set(value As String)
            s__Summary = value
        End Set
    End Property
    Private s__Summary As String = T_DefText
#End Region
#Region "   Description"
    '################################################
    '###### Description
    Friend ReadOnly Property HasDescription As Boolean
        Get
            ' Empty text counts as no description, so SQLExport and f_WriteXML leave the column or
            ' element out rather than writing it empty.
            HasDescription = Description.Length > 0
        End Get
    End Property
    Friend Property Description As String
        Get
            Description = s__Description
        End Get
        Set(value As String)
            s__Description = value
        End Set
    End Property
    Private s__Description As String = T_DefText
#End Region
#Region "   eXtended Description"
    '################################################
    '###### eXtended Description
    Friend ReadOnly Property HasXDescription As Boolean
        Get
            ' Same empty-means-absent rule as HasDescription, applied to vco_xdescription.
            HasXDescription = XDescription.Length > 0
        End Get
    End Property
    Friend Property XDescription As String
        Get
            Return s__XDescription
        End Get
        Set(value As String)
            s__XDescription = value
        End Set
    End Property
    Private s__XDescription As String = T_DefText
#End Region
#Region "   Task Percent Complete"
    '################################################
    '###### Task Percent Complete
    Friend ReadOnly Property HasPercentComplete As Boolean
        Get
            ' Any stored value other than -1 counts, and the setter limits those to 0 to 100.
            ' VCOType reads this to choose between Journal and Action.
            HasPercentComplete = PercentComplete <> N_DefPercentComplete
        End Get
    End Property
    Friend Property PercentComplete As Integer
        Get
            Return i__PercentComplete
        End Get
        Set(value As Integer)
            ' Values other than -1 and 0 to 100 are ignored and the previous value stays. For
            ' example, setting 150 after 40 keeps 40.
            If value = N_DefPercentComplete Or (value >= 0 And value <= 100) Then i__PercentComplete = value
        End Set
    End Property
    Private i__PercentComplete As Integer = N_DefPercentComplete
#End Region
#Region "   VCO Assets"
    '################################################
    '###### VCO Assets

    '################################################
    '###### VCOAssets
#Region "       VCOAssets"
    Friend ReadOnly Property HasVCOAssets As Boolean
        Get
            ' Checks the field directly, so asking never creates the collection the way the
            ' VCOAssets getter would.
            HasVCOAssets = False
            If o__VCOAssets IsNot Nothing Then HasVCOAssets = o__VCOAssets.Items.Count > 0
        End Get
    End Property
    ''' <summary>
    ''' Passing o__Assets means links added here resolve through the same table that
    ''' SQLSetOrderingSummary, SQLValidateField and p_WriteVCOAsset query by asset ID.
    ''' </summary>
    Friend ReadOnly Property VCOAssets As clsVCOAssets
        Get
            'This is pretty brutal unless we can do it where the assets are read in the DB.  There's no way to check for this in advance.

            If o__VCOAssets Is Nothing Then o__VCOAssets = New clsVCOAssets(o__Assets)

            VCOAssets = o__VCOAssets
        End Get

    End Property
    Private o__VCOAssets As clsVCOAssets = Nothing  'This is created on first access.
#End Region 'VCOAssets

#End Region
#Region "   Task Predecessor Guids"
    '################################################
    '###### Task Predecessor Guids
    Friend ReadOnly Property HasTaskPredecessorGuids As Boolean
        Get
            ' Inspects the field so the list is not created just to be tested; Count > Nothing
            ' compares with zero.
            HasTaskPredecessorGuids = False
            If k__TaskPredecessorsGuids IsNot Nothing Then
                HasTaskPredecessorGuids = k__TaskPredecessorsGuids.Count > Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Empty guids and duplicates are dropped, so the list holds each guid once in insertion order.
    ''' Contains scans the list linearly.
    ''' </summary>
    Friend Sub AddTaskPredecessorGuid(k_Guid As System.Guid)
        If k_Guid <> System.Guid.Empty AndAlso Not TaskPredecessorGuids.Contains(k_Guid) Then TaskPredecessorGuids.Add(k_Guid)
    End Sub
    Friend ReadOnly Property TaskPredecessorGuids As List(Of System.Guid)
        Get
            ' Created on first read. Callers adding through the returned list bypass the empty and
            ' duplicate checks of AddTaskPredecessorGuid.
            If k__TaskPredecessorsGuids Is Nothing Then k__TaskPredecessorsGuids = New Generic.List(Of System.Guid)
            Return k__TaskPredecessorsGuids
        End Get
    End Property
    Private k__TaskPredecessorsGuids As Generic.List(Of System.Guid) = Nothing
#End Region
#Region "   Task Successor Guids"
    '################################################
    '###### Task Successor Guids
    Friend ReadOnly Property HasTaskSuccessorGuids As Boolean
        Get
            HasTaskSuccessorGuids = False
            If k__TaskSuccessorsGuids IsNot Nothing Then
                HasTaskSuccessorGuids = k__TaskSuccessorsGuids.Count > Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same rules as AddTaskPredecessorGuid: empty guids and repeats are dropped.
    ''' </summary>
    Friend Sub AddTaskSuccessorGuid(k_Guid As System.Guid)
        If k_Guid <> System.Guid.Empty AndAlso Not TaskSuccessorGuids.Contains(k_Guid) Then TaskSuccessorGuids.Add(k_Guid)
    End Sub
    Friend ReadOnly Property TaskSuccessorGuids As List(Of System.Guid)
        Get
            If k__TaskSuccessorsGuids Is Nothing Then k__TaskSuccessorsGuids = New Generic.List(Of System.Guid)
            Return k__TaskSuccessorsGuids
        End Get
    End Property
    Private k__TaskSuccessorsGuids As Generic.List(Of System.Guid) = Nothing
#End Region
#Region "   NextAction"
    '################################################
    '###### NextAction
    Friend Property NextAction As Boolean
        Get
            Return b__NextAction
        End Get
        Set(value As Boolean)
            b__NextAction = value
        End Set
    End Property
    Private b__NextAction As Boolean = B_DefNextAction
#End Region
    ''' <summary>
    ''' Given the setter's range this matches HasPercentComplete: any value from 0 up is a task, -1
    ''' is not.
    ''' </summary>
    Friend ReadOnly Property IsATask() As Boolean
        Get
            Return Me.PercentComplete >= 0
        End Get
    End Property
    ''' <summary>
    ''' Example: 100 is a finished task and returns False, 0 or 99 return True, and -1 fails IsATask
    ''' and returns False.
    ''' </summary>
    Friend ReadOnly Property IsIncompleteTask() As Boolean
        Get
            Return IsATask And Me.PercentComplete < 100
        End Get
    End Property
    Private s__BackLink As String = String.Empty

    'Database functionality
    Private sb__ColumnList As New System.Text.StringBuilder
    ''' <summary>
    ''' Both builders are shared by SQLExport, SQLExportVCOAsset and p_AppendSQLValue. Each
    ''' statement clears them first, so one statement must be queued before the next is started and
    ''' calls must not overlap.
    ''' </summary>
    Private sb__ValueList As New System.Text.StringBuilder

    ''' <summary>
    ''' Queues one REPLACE INTO vco statement, then one REPLACE INTO vcoast statement per asset
    ''' link, on o_SourceDoc's SQL list. Optional columns are emitted only when a value resolves, so
    ''' absent data takes the table's column default. Text passes through sqlNames.f_SQLWrapText
    ''' before being spliced in, and numbers and flags go in as their string forms.
    ''' </summary>
    Friend Sub SQLExport(o_SourceDoc As clsSourceDoc)

        sb__ColumnList.Clear()
        sb__ValueList.Clear()

        ' sd_id comes from the parameter, not from SourceDocID, so the caller decides which
        ' document the row belongs to.
        p_AppendSQLValue("sd_id", o_SourceDoc.DocumentID.ToString)
        p_AppendSQLValue("vco_guid", sqlNames.f_SQLWrapText(VCOGuid.ToString))
        ' HasProjectGuid reads ProjectGuid, so for a project record this is where the derived,
        ' document-specific guid is computed and written.
        If HasProjectGuid Then p_AppendSQLValue("vco_project", sqlNames.f_SQLWrapText(ProjectGuid.ToString))
        If HasSubprojectGuid Then p_AppendSQLValue("vco_subproject", sqlNames.f_SQLWrapText(SubprojectGuid.ToString))
        '### Always write VCOType
        p_AppendSQLValue("vco_type", CInt(VCOType).ToString)
        '### Always write VCOReadOnly
        p_AppendSQLValue("vco_readonly", f_BoolToInt(VCOReadOnly).ToString)

        p_AppendSQLValue("vco_summary", sqlNames.f_SQLWrapText(Summary.ToString))

        If HasPercentComplete Then p_AppendSQLValue("vco_percent", PercentComplete.ToString)

        '###Always write both Priority and PriorityRaw.
        p_AppendSQLValue("vco_priority", Priority.ToString)
        ' Priority already falls back to the raw value, so when no explicit priority was set both
        ' columns carry the same number.
        p_AppendSQLValue("vco_priority_raw", PriorityRaw.ToString)

        ' Dates use the configured storage format, the same one p_ReadXML parses with
        ' TryParseExact.
        If HasDTStart Then p_AppendSQLValue("vco_dtstart", sqlNames.f_SQLWrapText(Format(DTStart, o_G.Options.DateStorageFormat)))
        If HasDTStartRaw Then p_AppendSQLValue("vco_dtstart_raw", sqlNames.f_SQLWrapText(Format(DTStartRaw, o_G.Options.DateStorageFormat)))

        If HasDTEnd Then p_AppendSQLValue("vco_dtend", sqlNames.f_SQLWrapText(Format(DTEnd, o_G.Options.DateStorageFormat)))
        If HasDTEndRaw Then p_AppendSQLValue("vco_dtend_raw", sqlNames.f_SQLWrapText(Format(DTEndRaw, o_G.Options.DateStorageFormat)))

        If IsRecurring Then
            p_AppendSQLValue("vco_rt_period", RTPeriod.ToString)
            p_AppendSQLValue("vco_rt_interval", CInt(RTInterval).ToString)
        End If

        If HasCommitted Then p_AppendSQLValue("vco_committed", f_BoolToInt(Committed).ToString)
        If HasCommittedRaw Then p_AppendSQLValue("vco_committed_raw", f_BoolToInt(CommittedRaw).ToString)

        ' Deadline is written only when True, so a False deadline leaves the column at its table
        ' default.
        If Me.Deadline Then p_AppendSQLValue("vco_deadline", f_BoolToInt(Deadline).ToString)

        '### Always write NextAction
        p_AppendSQLValue("vco_nextaction", f_BoolToInt(NextAction).ToString)

        If HasDescription Then p_AppendSQLValue("vco_description", sqlNames.f_SQLWrapText(Description))
        If HasXDescription Then p_AppendSQLValue("vco_xdescription", sqlNames.f_SQLWrapText(XDescription))

        ' Column and value lists line up by position because p_AppendSQLValue appends to both
        ' together. Example: document 7 and an Action give columns "sd_id, vco_guid, vco_type,
        ' ..." with values "7, wrapped guid, 2, ...". The statement must be queued before the
        ' asset loop, which clears the builders.
        o_SourceDoc.GetSQL.Add(String.Format("REPLACE INTO {0} ({1}) VALUES ({2});", "vco", sb__ColumnList.ToString, sb__ValueList.ToString))

        If HasVCOAssets Then
            For Each o_VCOAsset As clsVCOAsset In VCOAssets.Items
                SQLExportVCOAsset(o_SourceDoc, o_VCOAsset)
            Next
        End If
    End Sub                                     'SQLExport
    ''' <summary>
    ''' Writes one link row keyed by document ID and VCO guid. Only the asset ID, role and raw flag
    ''' are stored here; type, format, value and the rest are read from the shared asset record
    ''' elsewhere.
    ''' </summary>
    Private Sub SQLExportVCOAsset(o_SourceDoc As clsSourceDoc, o_VCOAsset As clsVCOAsset)

        sb__ColumnList.Clear()
        sb__ValueList.Clear()

        p_AppendSQLValue("sd_id", o_SourceDoc.DocumentID.ToString)
        p_AppendSQLValue("vco_guid", sqlNames.f_SQLWrapText(VCOGuid.ToString))

        With o_VCOAsset
            p_AppendSQLValue("ast_id", .ID.ToString)
            p_AppendSQLValue("ast_role", CInt(.Role).ToString)
            p_AppendSQLValue("ast_raw", f_BoolToInt(.Raw).ToString)

        End With

        o_SourceDoc.GetSQL.Add(String.Format("REPLACE INTO {0} ({1}) VALUES ({2});", "vcoast", sb__ColumnList.ToString, sb__ValueList.ToString))

    End Sub                     'SQLExportVCOAsset
    ''' <summary>
    ''' Adds a separator to both builders whenever the column list is non-empty, so the first pair
    ''' has no leading comma. Example: after ("sd_id", "7") the lists read "sd_id" and "7"; adding
    ''' ("vco_type", "2") gives "sd_id, vco_type" and "7, 2".
    ''' </summary>
    Private Sub p_AppendSQLValue(s_ColumnName As String, s_Value As String)
        If sb__ColumnList.Length > 0 Then
            sb__ColumnList.Append(", ")
            sb__ValueList.Append(", ")
        End If
        sb__ColumnList.Append(s_ColumnName)
        sb__ValueList.Append(s_Value)
    End Sub

    ''' <summary>
    ''' Fills this object from the reader's current row, matching columns by name through
    ''' ImportSQLField. Ordering mode loads only what SQLSetOrderingSummary needs to label the row
    ''' and records the column in OrderingColumnName.
    ''' </summary>
    Friend Sub SQLImport(ByRef o_DataReader As SQLite.SQLiteDataReader, ByRef s_ColumnNames() As String, Optional i_OrderColumnOrdinal As Integer = N_NoIndex)
        Dim s_OrderColumnName As String = String.Empty

        ' N_NoIndex means no ordering column, so every column of the row is imported. Otherwise only
        ' the ordering column is imported, plus the columns it depends on. s_ColumnNames must be
        ' in reader ordinal order, because names are looked up by ordinal.
        If i_OrderColumnOrdinal <> N_NoIndex Then
            'Get data only from that column.
            Me.OrderingColumnName = s_ColumnNames(i_OrderColumnOrdinal)

            ' The case labels are upper-cased literals, so matching ignores the case of the column
            ' name.
            Select Case s__OrderingColumnName.ToUpper
            ' Project and subproject labels also need the document ID, which SQLSetOrderingSummary
            ' passes to the reimport, and the type, which the ProjectGuid and SubprojectGuid
            ' getters consult. NULL companions are skipped and keep their defaults.
            Case "vco_project".ToUpper, "vco_subproject".ToUpper
                Dim i_Ordinal As Integer = o_DataReader.GetOrdinal("sd_id")
                If Not o_DataReader.IsDBNull(i_Ordinal) Then ImportSQLField(o_DataReader, s_ColumnNames(i_Ordinal), i_Ordinal)
                i_Ordinal = o_DataReader.GetOrdinal("vco_type")
                If Not o_DataReader.IsDBNull(i_Ordinal) Then ImportSQLField(o_DataReader, s_ColumnNames(i_Ordinal), i_Ordinal)
                ImportSQLField(o_DataReader, s_ColumnNames(i_OrderColumnOrdinal), i_OrderColumnOrdinal)
            ' Any asset column is served by importing ast_id, whose handler in ImportSQLField
            ' reads every asset column at once, plus sd_id. The parameter is reused as a scratch
            ' ordinal here and no longer holds the ordering column afterwards.
            Case "ast_format".ToUpper, "ast_group".ToUpper, "ast_id".ToUpper, "ast_name".ToUpper, "ast_role".ToUpper, _
                    "ast_raw".ToUpper, "ast_type".ToUpper, "ast_inherit".ToUpper, "ast_value".ToUpper
                i_OrderColumnOrdinal = o_DataReader.GetOrdinal("ast_id")
                If Not o_DataReader.IsDBNull(i_OrderColumnOrdinal) Then ImportSQLField(o_DataReader, s_ColumnNames(i_OrderColumnOrdinal), i_OrderColumnOrdinal)
                i_OrderColumnOrdinal = o_DataReader.GetOrdinal("sd_id")
                If Not o_DataReader.IsDBNull(i_OrderColumnOrdinal) Then ImportSQLField(o_DataReader, s_ColumnNames(i_OrderColumnOrdinal), i_OrderColumnOrdinal)
            Case Else
                ImportSQLField(o_DataReader, s_ColumnNames(i_OrderColumnOrdinal), i_OrderColumnOrdinal)
            End Select

        Else
            ' An empty name does not lower IsOrderingColumn, because that setter only raises the
            ' flag for a non-empty name.
            Me.OrderingColumnName = String.Empty
            'Get data from all columns.
            For i_Index As Integer = 0 To s_ColumnNames.Length - 1
                ' Relies on reader ordinal i matching s_ColumnNames(i). Names ImportSQLField does
                ' not know fall through its Select without effect.
                ImportSQLField(o_DataReader, s_ColumnNames(i_Index), i_Index)
            Next
        End If

    End Sub                                     'SQLImport
    ''' <summary>
    ''' Replaces Summary with a localized label for the value of OrderingColumnName, built from the
    ''' fields SQLImport loaded. Call it after SQLImport in ordering mode; with an empty name the
    ''' final Case produces ": ??".
    ''' </summary>
    Friend Sub SQLSetOrderingSummary()
        'This sets the VCO's summary field based on our First Summary Type field.
        '### Make sure to only use client-side strings here.

        Dim l_VCOAsset As New List(Of clsVCOAsset)

        Select Case Me.OrderingColumnName.ToUpper
        Case "vco_pk".ToUpper
            Me.Summary = String.Format("{0}: {1}", "vco_pk", Me.PrimaryKey.ToString)
        Case "vco_guid".ToUpper
            Me.Summary = String.Format("{0}: {1}", "vco_guid", Me.VCOGuid.ToString)
        Case "vco_type".ToUpper
            ' Any type other than Subproject, Project or Action, including an unexpected stored
            ' number, is labelled as Journal.
            Select Case Me.VCOType
            Case clsVCO.enumVCOType.vct_Subproject
                Me.Summary = My.Resources.T_colProjTypeSubproject
            Case clsVCO.enumVCOType.vct_Project
                Me.Summary = My.Resources.T_colProjTypeProject
            Case clsVCO.enumVCOType.vct_Action
                Me.Summary = My.Resources.T_colProjTypeAction
            Case Else
                Me.Summary = My.Resources.T_colProjTypeJournal
            End Select
        Case "vco_readonly".ToUpper
            If Me.VCOReadOnly Then
                Me.Summary = My.Resources.T_colReadOnly1
            Else
                Me.Summary = My.Resources.T_colReadOnly0
            End If
        Case "vco_project".ToUpper
            Dim b_FoundProject As Boolean = False
            ' Only attempted when a document ID and a project guid exist. This object is passed to
            ' ReimportToVCO with the document ID, type and guid. When it reports a match, the
            ' ordering column name is set to vco_project again and Summary is not replaced here;
            ' otherwise the "no project" label is used.
            If Me.SourceDocID <> Nothing And Me.HasProjectGuid Then b_FoundProject = o_G.Database.ReimportToVCO(Me, Me.SourceDocID, enumVCOType.vct_Project, Me.ProjectGuid, New String() {})
            If b_FoundProject Then
                Me.OrderingColumnName = "vco_project"
            Else
                Me.Summary = My.Resources.T_colProjectNone
            End If
        Case "vco_subproject".ToUpper
            Dim b_FoundSubproject As Boolean = False
            ' Mirrors the project case, using the subproject guid and type.
            If Me.SourceDocID <> Nothing And Me.HasSubprojectGuid Then b_FoundSubproject = o_G.Database.ReimportToVCO(Me, Me.SourceDocID, enumVCOType.vct_Subproject, Me.SubprojectGuid, New String() {})
            If b_FoundSubproject Then
                Me.OrderingColumnName = "vco_subproject"
            Else
                Me.Summary = My.Resources.T_colSubprojectNone
            End If
        Case "vco_summary".ToUpper
            ' Length = Nothing compares with zero, so an empty summary gets the "none" label and
            ' anything else is wrapped in the summary format.
            If Me.Summary.Length = Nothing Then
                Me.Summary = My.Resources.T_colSummaryNone
            Else
                Me.Summary = String.Format(My.Resources.T_colSummary, Me.Summary)
            End If
        Case "vco_percent".ToUpper
            If Me.HasPercentComplete Then
                Me.Summary = String.Format(My.Resources.T_colPercent, Me.PercentComplete.ToString)
            Else
                Me.Summary = My.Resources.T_colPercentNone
            End If
        Case "vco_priority".ToUpper
            If Me.HasPriority Then
                Me.Summary = String.Format(My.Resources.T_colPriority, Me.Priority.ToString)
            Else
                Me.Summary = My.Resources.T_colPriorityNone
            End If
        Case "vco_priority_raw".ToUpper
            If Me.HasPriorityRaw Then
                Me.Summary = String.Format(My.Resources.T_colPriorityRaw, Me.PriorityRaw.ToString)
            Else
                Me.Summary = My.Resources.T_colPriorityRawNone
            End If
        Case "vco_dtstart".ToUpper
            If Me.HasDTStart Then
                Me.Summary = String.Format(My.Resources.T_colDTStart1, Format(Me.DTStart, o_G.Options.DateDisplayFormat))
            Else
                Me.Summary = My.Resources.T_colDTStart0
            End If
        Case "vco_dtstart_raw".ToUpper
            If Me.HasDTStartRaw Then
                Me.Summary = String.Format(My.Resources.T_colDTStart1, Format(Me.DTStartRaw, o_G.Options.DateDisplayFormat))
            Else
                Me.Summary = My.Resources.T_colDTStart0
            End If
        Case "vco_dtend".ToUpper
            If Me.HasDTEnd Then
                Me.Summary = String.Format(My.Resources.T_colDTEnd1, Format(Me.DTEnd, o_G.Options.DateDisplayFormat))
            Else
                Me.Summary = My.Resources.T_colDTEnd0
            End If
        Case "vco_dtend_raw".ToUpper
            If Me.HasDTEndRaw Then
                Me.Summary = String.Format(My.Resources.T_colDTEnd1, Format(Me.DTEndRaw, o_G.Options.DateDisplayFormat))
            Else
                Me.Summary = My.Resources.T_colDTEnd0
            End If
        Case "vco_rt_period".ToUpper
            If Me.IsRecurring Then
                Me.Summary = String.Format(My.Resources.T_colRTPeriod1, Me.RTPeriod.ToString)
            Else
                Me.Summary = My.Resources.T_colRT0
            End If
        Case "vco_rt_interval".ToUpper
            If Me.IsRecurring Then
                Me.Summary = String.Format(My.Resources.T_colRTInterval1, f_RecurringTaskIntervalToString(Me.RTInterval))
            Else
                Me.Summary = My.Resources.T_colRT0
            End If
        Case "vco_committed".ToUpper
            If Me.HasCommitted Then
                If Me.Committed Then
                    Me.Summary = My.Resources.T_colCommitted1
                Else
                    Me.Summary = My.Resources.T_colCommitted0
                End If
            Else
                Me.Summary = My.Resources.T_colCommittedNone
            End If
        Case "vco_committed_raw".ToUpper
            If Me.HasCommittedRaw Then
                If Me.CommittedRaw Then
                    Me.Summary = My.Resources.T_colCommittedRaw1
                Else
                    Me.Summary = My.Resources.T_colCommittedRaw0
                End If
            Else
                Me.Summary = My.Resources.T_colCommittedRawNone
            End If
        Case "vco_deadline".ToUpper
            If Me.Deadline Then
                Me.Summary = My.Resources.T_colDeadline1
            Else
                Me.Summary = My.Resources.T_colDeadline0
            End If
        Case "vco_nextaction".ToUpper
            If Me.NextAction Then
                Me.Summary = My.Resources.T_colNextAction1
            Else
                Me.Summary = My.Resources.T_colNextAction0
            End If
        ' sd_id and sd_name both show the file name. These branches read SourceDoc, which may
        ' resolve the document through the global collection by ID.
        Case "sd_id".ToUpper, "sd_name".ToUpper
            If Me.SourceDoc.FileName.Length = Nothing Then
                Me.Summary = My.Resources.T_colFilenameNone
            Else
                Me.Summary = String.Format(My.Resources.T_colFilename, Me.SourceDoc.FileName)
            End If
        Case "sd_path".ToUpper
            If Me.SourceDoc.FilePath.Length = Nothing Then
                Me.Summary = My.Resources.T_colFilePathNone
            Else
                Me.Summary = String.Format(My.Resources.T_colFilename, Me.SourceDoc.FilePath)
            End If
        Case "sd_type".ToUpper
            Select Case Me.SourceDoc.DocumentType
            Case enumDocumentType.edt_LocalMap
                Me.Summary = String.Format(My.Resources.T_colFileTypeLocalMap, Me.SourceDoc.FileName)
            Case enumDocumentType.edt_LocalDirectory
                Me.Summary = String.Format(My.Resources.T_colFileTypeLocalDirectory, Me.SourceDoc.FilePath)
            Case Else
                Me.Summary = String.Format(My.Resources.T_colFileTypeNone)
            End Select
        Case "ast_type".ToUpper
            Dim e_Type As enumType = clsAsset.enumType.ast_None
            ' Asset columns describe a single link: the one VCOAssets.GetItem returns for these
            ' arguments. Type, inheritable flag, format, group, name and value are looked up on
            ' the shared asset by the link's ID, while role and raw flag come from the link
            ' itself. With no link the "none" labels apply. Reading VCOAssets creates the
            ' collection if needed.
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then e_Type = o__Assets.Item(o_VCOAsset.ID).Type

            Select Case e_Type
            Case enumType.ast_Tag
                Me.Summary = My.Resources.T_colAssetTypeTag
            Case enumType.ast_Contact
                Me.Summary = My.Resources.T_colAssetTypeContact
            Case enumType.ast_Hyperlink
                Me.Summary = My.Resources.T_colAssetTypeHyperlink
            Case enumType.ast_Query
                Me.Summary = My.Resources.T_colAssetTypeQuery
            Case Else
                Me.Summary = My.Resources.T_colAssetTypeNone
            End Select
        Case "ast_inherit".ToUpper
            Dim b_Inheritable As Boolean = False
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then b_Inheritable = o__Assets.Item(o_VCOAsset.ID).Inheritable
            If b_Inheritable Then
                Me.Summary = String.Format(My.Resources.T_colAssetInheritable1)
            Else
                Me.Summary = String.Format(My.Resources.T_colAssetInheritable0)
            End If
        Case "ast_format".ToUpper
            Dim e_Format As enumFormat = clsAsset.enumFormat.asf_None
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then e_Format = o__Assets(o_VCOAsset.ID).Format

            Select Case e_Format
            Case enumFormat.asf_MindManagerCustomIcon
                Me.Summary = String.Format(My.Resources.T_colAssetFormatCustomIcon)
            Case enumFormat.asf_MindManagerFillColour
                Me.Summary = String.Format(My.Resources.T_colAssetFormatFillColour)
            Case enumFormat.asf_MindManagerFontColour
                Me.Summary = String.Format(My.Resources.T_colAssetFormatFontColour)
            Case enumFormat.asf_MindManagerHyperlink
                Me.Summary = String.Format(My.Resources.T_colAssetFormatHyperlink)
            Case enumFormat.asf_MindManagerPriority
                Me.Summary = String.Format(My.Resources.T_colAssetFormatPriority)
            Case enumFormat.asf_MindManagerProgress
                Me.Summary = String.Format(My.Resources.T_colAssetFormatProgress)
            Case enumFormat.asf_MindManagerResource
                Me.Summary = String.Format(My.Resources.T_colAssetFormatResource)
            Case enumFormat.asf_MindManagerStockIcon
                Me.Summary = String.Format(My.Resources.T_colAssetFormatStockIcon)
            Case enumFormat.asf_MindManagerTextLabel
                Me.Summary = String.Format(My.Resources.T_colAssetFormatTextLabel)
            Case Else
                Me.Summary = String.Format(My.Resources.T_colAssetFormatNone)
            End Select
        Case "ast_group".ToUpper
            Dim s_Group As String = String.Empty
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then s_Group = o__Assets(o_VCOAsset.ID).Group

            If s_Group.Length > Nothing Then
                Me.Summary = String.Format(My.Resources.T_colAssetGroup, s_Group)
            Else
                Me.Summary = My.Resources.T_colAssetGroupNone
            End If
        Case "ast_name".ToUpper
            Dim s_Name As String = String.Empty
            Dim s_Group As String = String.Empty
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then
                s_Name = o__Assets.Item(o_VCOAsset.ID).Name
                s_Group = o__Assets.Item(o_VCOAsset.ID).Group
            End If

            If s_Name.Length > Nothing Then
                If s_Group.Length = 0 Then
                    ' A name with no group uses the plain name format; with a group, both are
                    ' passed to the grouped format.
                    Me.Summary = String.Format(My.Resources.T_colAssetName, s_Name)
                Else
                    Me.Summary = String.Format(My.Resources.T_colGroupAssetName, s_Group, s_Name)
                End If
            Else
                Me.Summary = My.Resources.T_colAssetNameNone
            End If
        Case "ast_value".ToUpper
            Dim s_Value As String = String.Empty
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then s_Value = o__Assets.Item(o_VCOAsset.ID).Value

            If s_Value.Length > Nothing Then
                Me.Summary = String.Format(My.Resources.T_colAssetValue, s_Value)
            Else
                Me.Summary = My.Resources.T_colAssetValueNone
            End If
        Case "ast_role".ToUpper
            Dim e_Role As enumRole = clsAsset.enumRole.asr_None
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then e_Role = o_VCOAsset.Role

            Select Case e_Role
            Case enumRole.asr_ActivityManager
                Me.Summary = My.Resources.T_colAssetRoleActivityManager
            Case enumRole.asr_ActivityOwner
                Me.Summary = My.Resources.T_colAssetRoleActivityOwner
            Case enumRole.asr_ActivityProvider
                Me.Summary = My.Resources.T_colAssetRoleActivityProvider
            Case enumRole.asr_ActivityPartner
                Me.Summary = My.Resources.T_colAssetRoleActivityPartner
            Case enumRole.asr_Unresolved
                Me.Summary = My.Resources.T_colAssetRoleDefault
            Case Else
                Me.Summary = My.Resources.T_colAssetRoleNone
            End Select
        Case "ast_raw".ToUpper
            Dim b_Raw As TriState = TriState.UseDefault
            Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
            If o_VCOAsset IsNot Nothing Then b_Raw = f_BoolToTristate(o_VCOAsset.Raw)
            ' The link's Boolean becomes a tri-state so that "no link" (UseDefault) can be told
            ' apart from False.
            Select Case b_Raw
            Case TriState.True
                Me.Summary = My.Resources.T_colAssetRaw1
            Case TriState.False
                Me.Summary = My.Resources.T_colAssetRaw0
            Case TriState.UseDefault
                Me.Summary = My.Resources.T_colAssetRawNone
            End Select
        Case Else
            ' Unlisted columns show the column name followed by "??".
            Me.Summary = String.Format("{0}: {1}", Me.OrderingColumnName, "??")
        End Select
    End Sub

    ''' <summary>
    ''' Sets one field from the named column of the current row. NULL leaves the existing value
    ''' untouched, and values pass through the property setters, so their range checks apply; a
    ''' priority of 0, for instance, is dropped. Unknown names are ignored.
    ''' </summary>
    Friend Sub ImportSQLField(ByRef o_DataReader As SQLite.SQLiteDataReader, s_ColumnName As String, i_Ordinal As Integer)
        Select Case s_ColumnName.ToUpper
        Case "vco_pk".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.PrimaryKey = o_DataReader.GetInt32(i_Ordinal)
        Case "sd_id".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.SourceDocID = o_DataReader.GetInt32(i_Ordinal)
        Case "vco_guid".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.VCOGuid = o_DataReader.GetGuid(i_Ordinal)
        Case "vco_project".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.ProjectGuid = o_DataReader.GetGuid(i_Ordinal)
        Case "vco_subproject".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.SubprojectGuid = o_DataReader.GetGuid(i_Ordinal)
        Case "vco_type".ToUpper
            ' Both type fields are cleared first so no earlier cached type survives. The stored
            ' integer goes straight into the canonical field, bypassing the setter. If the column
            ' is NULL, unreadable or 0, the field stays zero, and the next VCOType read derives it
            ' from percent complete alone; it never reaches Project or Subproject, because the
            ' provisional type was cleared too.
            Me.e__Type = Nothing
            Me.e__ProvisionalType = Nothing
            If Not o_DataReader.IsDBNull(i_Ordinal) Then
                Try
                    Me.e__Type = o_DataReader.GetInt32(i_Ordinal)
                Catch ex As Exception
                    Me.e__Type = Nothing
                    Me.e__ProvisionalType = Nothing
                End Try
            End If
        Case "vco_readonly".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.VCOReadOnly = o_DataReader.GetBoolean(i_Ordinal)

        Case "vco_summary".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.Summary = o_DataReader.GetString(i_Ordinal)
        Case "vco_description".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.Description = o_DataReader.GetString(i_Ordinal)
        Case "vco_xdescription".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.XDescription = o_DataReader.GetString(i_Ordinal)
        Case "vco_percent".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.PercentComplete = o_DataReader.GetInt32(i_Ordinal)
        Case "vco_priority".ToUpper
            ' Goes through the Priority setter, which stores 10 as an explicit value even though
            ' the getter then falls back to the raw priority.
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.Priority = o_DataReader.GetInt32(i_Ordinal)
        Case "vco_priority_raw".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.PriorityRaw = o_DataReader.GetInt32(i_Ordinal)
        Case "vco_dtstart".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.DTStart = o_DataReader.GetDateTime(i_Ordinal)
        Case "vco_dtstart_raw".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.DTStartRaw = o_DataReader.GetDateTime(i_Ordinal)
        Case "vco_dtend".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.DTEnd = o_DataReader.GetDateTime(i_Ordinal)
        Case "vco_dtend_raw".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.DTEndRaw = o_DataReader.GetDateTime(i_Ordinal)
        Case "vco_rt_period".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.RTPeriod = o_DataReader.GetInt32(i_Ordinal)
        Case "vco_rt_interval".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then
                Me.RTInterval = o_DataReader.GetInt32(i_Ordinal)
            End If
        Case "vco_committed".ToUpper
            ' Stored through the Committed setter into the explicit field, which the getter
            ' prefers over the raw one.
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.Committed = o_DataReader.GetBoolean(i_Ordinal)
        Case "vco_committed_raw".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.CommittedRaw = o_DataReader.GetBoolean(i_Ordinal)
        Case "vco_deadline".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.Deadline = o_DataReader.GetBoolean(i_Ordinal)
        Case "vco_nextaction".ToUpper
            If Not o_DataReader.IsDBNull(i_Ordinal) Then Me.NextAction = o_DataReader.GetBoolean(i_Ordinal)

            '### ast_id is a special column - if it gets imported here, we must import all of the rest of the asset columns here, too.
        Case "ast_id".ToUpper
            ' The passed ordinal is replaced by a lookup by name, and the sibling asset columns
            ' are found the same way. The row must therefore contain every one of them, since
            ' GetOrdinal fails on a missing column.
            i_Ordinal = o_DataReader.GetOrdinal("ast_id")
            If Not o_DataReader.IsDBNull(i_Ordinal) Then
                Dim i_AssetID As Integer = o_DataReader.GetInt32(i_Ordinal)

                '## Explicitly get all the columns, because we don't get a column list
                i_Ordinal = o_DataReader.GetOrdinal("ast_type")
                ' Type, inheritable flag, format, value, role and raw flag must all be non-NULL,
                ' or no link is added. Group and name are optional.
                If Not o_DataReader.IsDBNull(i_Ordinal) Then
                    Dim e_Type As clsAsset.enumType = o_DataReader.GetInt32(i_Ordinal)

                    i_Ordinal = o_DataReader.GetOrdinal("ast_inherit")
                    If Not o_DataReader.IsDBNull(i_Ordinal) Then
                        Dim b_Inherit As Boolean = o_DataReader.GetBoolean(i_Ordinal)

                        i_Ordinal = o_DataReader.GetOrdinal("ast_format")
                        If Not o_DataReader.IsDBNull(i_Ordinal) Then
                            Dim e_Format As clsAsset.enumFormat = o_DataReader.GetInt32(i_Ordinal)

                            i_Ordinal = o_DataReader.GetOrdinal("ast_value")
                            If Not o_DataReader.IsDBNull(i_Ordinal) Then
                                Dim s_Value As String = o_DataReader.GetString(i_Ordinal)

                                i_Ordinal = o_DataReader.GetOrdinal("ast_role")
                                If Not o_DataReader.IsDBNull(i_Ordinal) Then
                                    Dim e_Role As clsAsset.enumRole = o_DataReader.GetInt32(i_Ordinal)

                                    i_Ordinal = o_DataReader.GetOrdinal("ast_raw")
                                    If Not o_DataReader.IsDBNull(i_Ordinal) Then
                                        Dim b_Raw As Boolean = o_DataReader.GetBoolean(i_Ordinal)

                                        i_Ordinal = o_DataReader.GetOrdinal("ast_group")
                                        Dim s_Group As String = String.Empty
                                        If Not o_DataReader.IsDBNull(i_Ordinal) Then s_Group = o_DataReader.GetString(i_Ordinal)

                                        Dim s_Name As String = String.Empty
                                        ' For contacts the value doubles as the name unless an
                                        ' ast_name column supplies one.
                                        If e_Type = enumType.ast_Contact Then s_Name = s_Value
                                        i_Ordinal = o_DataReader.GetOrdinal("ast_name")
                                        If Not o_DataReader.IsDBNull(i_Ordinal) Then s_Name = o_DataReader.GetString(i_Ordinal)

                                        ' The link is added through the lazily created VCOAssets,
                                        ' which shares this object's asset table.
                                        Me.VCOAssets.Add(e_Role, b_Raw, e_Type, e_Format, b_Inherit, s_Value, s_Group, s_Name, "", "")
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Select
    End Sub                     'ImportSQLField
    ''' <summary>
    ''' Tells whether the reader's column in the current row equals this object's value. NULL is
    ''' mapped to the same default the class uses, so unset values match. Example: a NULL
    ''' vco_percent reads as -1 and matches a record with no percent complete. Unknown columns
    ''' return False.
    ''' </summary>
    Friend Function SQLValidateField(ByRef o_DataReader As SQLite.SQLiteDataReader, ByRef s_ColumnNames() As String, i_Ordinal As Integer) As Boolean
        Dim l_VCOAssets As New List(Of clsAsset.enumRole)

        SQLValidateField = False

        Select Case s_ColumnNames(i_Ordinal).ToUpper
        Case "vco_pk".ToUpper
            Dim i_Data As Integer = 0
            If Not o_DataReader.IsDBNull(i_Ordinal) Then i_Data = o_DataReader.GetInt32(i_Ordinal)
            SQLValidateField = Me.PrimaryKey = i_Data
        Case "vco_guid".ToUpper
            Dim g_Data As Guid = System.Guid.Empty
            If Not o_DataReader.IsDBNull(i_Ordinal) Then g_Data = o_DataReader.GetGuid(i_Ordinal)
            SQLValidateField = Me.VCOGuid = g_Data
        Case "vco_type".ToUpper
            Dim i_Data As Integer = 0
            If Not o_DataReader.IsDBNull(i_Ordinal) Then i_Data = o_DataReader.GetInt32(i_Ordinal)
            ' VCOType is canonical here, so a stored 0 never matches: the getter never returns
            ' vct_None.
            SQLValidateField = CInt(Me.VCOType) = i_Data
        Case "vco_readonly".ToUpper
            Dim b_Data As Boolean = False
            If Not o_DataReader.IsDBNull(i_Ordinal) Then b_Data = o_DataReader.GetBoolean(i_Ordinal)
            SQLValidateField = Me.VCOReadOnly = b_Data
        Case "vco_project".ToUpper
            Dim g_Data As Guid = System.Guid.Empty
            If Not o_DataReader.IsDBNull(i_Ordinal) Then g_Data = o_DataReader.GetGuid(i_Ordinal)
            SQLValidateField = Me.ProjectGuid = g_Data
        Case "vco_subproject".ToUpper
            Dim g_Data As Guid = System.Guid.Empty
            If Not o_DataReader.IsDBNull(i_Ordinal) Then g_Data = o_DataReader.GetGuid(i_Ordinal)
            SQLValidateField = Me.SubprojectGuid = g_Data
        Case "vco_percent".ToUpper
            Dim i_Data As Integer = N_DefPercentComplete
            If Not o_DataReader.IsDBNull(i_Ordinal) Then i_Data = o_DataReader.GetInt32(i_Ordinal)
            SQLValidateField = Me.PercentComplete = i_Data
        Case "vco_priority".ToUpper
            Dim i_Data As Integer = clsVCO.N_LowestPriority
            If Not o_DataReader.IsDBNull(i_Ordinal) Then i_Data = o_DataReader.GetInt32(i_Ordinal)
            ' Priority falls back to the raw value, so with no explicit priority a row holding the
            ' raw number matches.
            SQLValidateField = Me.Priority = i_Data
        Case "vco_priority_raw".ToUpper
            Dim i_Data As Integer = clsVCO.N_LowestPriority
            If Not o_DataReader.IsDBNull(i_Ordinal) Then i_Data = o_DataReader.GetInt32(i_Ordinal)
            SQLValidateField = Me.PriorityRaw = i_Data
        Case "vco_dtstart".ToUpper
            ' NULL matches only when no date resolves. A non-NULL value with no local date, or
            ' with a different date, leaves the result False.
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasDTStart
            ElseIf Me.HasDTStart Then
                SQLValidateField = o_DataReader.GetDateTime(i_Ordinal) = Me.DTStart
            End If
        Case "vco_dtstart_raw".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasDTStartRaw
            ElseIf Me.HasDTStartRaw Then
                SQLValidateField = o_DataReader.GetDateTime(i_Ordinal) = Me.DTStartRaw
            End If
        Case "vco_dtend".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasDTEnd
            ElseIf Me.HasDTEnd Then
                SQLValidateField = o_DataReader.GetDateTime(i_Ordinal) = Me.DTEnd
            End If
        Case "vco_dtend_raw".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasDTEndRaw
            ElseIf Me.HasDTEndRaw Then
                SQLValidateField = o_DataReader.GetDateTime(i_Ordinal) = Me.DTEndRaw
            End If
        Case "vco_rt_period".ToUpper
            ' NULL matches a non-recurring record. A non-NULL period is compared directly, whether
            ' or not the record counts as recurring.
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.IsRecurring
            Else
                SQLValidateField = o_DataReader.GetInt32(i_Ordinal) = Me.RTPeriod
            End If
        Case "vco_rt_interval".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.IsRecurring
            Else
                SQLValidateField = o_DataReader.GetInt32(i_Ordinal) = Me.RTInterval
            End If
        Case "vco_committed".ToUpper
            Dim b_Data As Boolean = False
            If Not o_DataReader.IsDBNull(i_Ordinal) Then b_Data = o_DataReader.GetBoolean(i_Ordinal)
            SQLValidateField = Me.Committed = b_Data
        Case "vco_committed_raw".ToUpper
            Dim b_Data As Boolean = False
            If Not o_DataReader.IsDBNull(i_Ordinal) Then b_Data = o_DataReader.GetBoolean(i_Ordinal)
            SQLValidateField = Me.CommittedRaw = b_Data
        Case "vco_deadline".ToUpper
            Dim b_Data As Boolean = False
            If Not o_DataReader.IsDBNull(i_Ordinal) Then b_Data = o_DataReader.GetBoolean(i_Ordinal)
            SQLValidateField = Me.Deadline = b_Data
        Case "vco_nextaction".ToUpper
            Dim b_Data As Boolean = False
            If Not o_DataReader.IsDBNull(i_Ordinal) Then b_Data = o_DataReader.GetBoolean(i_Ordinal)
            SQLValidateField = Me.NextAction = b_Data
        Case "sd_id".ToUpper
            Dim i_Data As Integer = Nothing
            If Not o_DataReader.IsDBNull(i_Ordinal) Then i_Data = o_DataReader.GetInt32(i_Ordinal)
            SQLValidateField = Me.SourceDocID = i_Data
        Case "sd_name".ToUpper
            Dim s_Data As String = String.Empty
            If Not o_DataReader.IsDBNull(i_Ordinal) Then s_Data = o_DataReader.GetString(i_Ordinal)
            ' String.Compare with ignoreCase True returns 0 on a match, so names differing only in
            ' case count as equal.
            SQLValidateField = (String.Compare(Me.SourceDoc.FileName, s_Data, True) = Nothing)
        Case "sd_path".ToUpper
            Dim s_Data As String = String.Empty
            If Not o_DataReader.IsDBNull(i_Ordinal) Then s_Data = o_DataReader.GetString(i_Ordinal)
            SQLValidateField = (String.Compare(Me.SourceDoc.FilePath, s_Data, True) = Nothing)
        Case "sd_type".ToUpper
            Dim e_Data As enumDocumentType = enumDocumentType.edt_None
            If Not o_DataReader.IsDBNull(i_Ordinal) Then e_Data = o_DataReader.GetInt32(i_Ordinal)
            SQLValidateField = Me.SourceDoc.DocumentType = e_Data
        Case "ast_type".ToUpper
            ' For each asset column, NULL matches exactly when this object has no asset links.
            ' Otherwise the value is compared with the link chosen by VCOAssets.GetItem, and no
            ' link means no match.
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim e_Data As clsAsset.enumType = clsAsset.enumType.ast_None
                If Not o_DataReader.IsDBNull(i_Ordinal) Then e_Data = o_DataReader.GetInt32(i_Ordinal)
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (e_Data = o__Assets.Item(o_VCOAsset.ID).Type)
            End If
        Case "ast_inherit".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim b_Data As Boolean = False
                If Not o_DataReader.IsDBNull(i_Ordinal) Then b_Data = o_DataReader.GetBoolean(i_Ordinal)
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (o__Assets.Item(o_VCOAsset.ID).Inheritable = b_Data)
            End If
        Case "ast_format".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim e_Data As clsAsset.enumFormat = clsAsset.enumFormat.asf_None
                If Not o_DataReader.IsDBNull(i_Ordinal) Then e_Data = o_DataReader.GetInt32(i_Ordinal)
                ' GetItem is called with two arguments here, so the type filter takes its
                ' parameter's default.
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault)
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (o__Assets.Item(o_VCOAsset.ID).Format = e_Data)
            End If
        Case "ast_group".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim s_Data As String = String.Empty
                If Not o_DataReader.IsDBNull(i_Ordinal) Then s_Data = o_DataReader.GetString(i_Ordinal)
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (String.Compare(o__Assets.Item(o_VCOAsset.ID).Group, s_Data, True) = Nothing)
            End If
        Case "ast_name".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim s_Data As String = String.Empty
                If Not o_DataReader.IsDBNull(i_Ordinal) Then s_Data = o_DataReader.GetString(i_Ordinal)
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (String.Compare(o__Assets.Item(o_VCOAsset.ID).Name, s_Data, True) = Nothing)
            End If
        Case "ast_value".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim s_Data As String = String.Empty
                If Not o_DataReader.IsDBNull(i_Ordinal) Then s_Data = o_DataReader.GetString(i_Ordinal)
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault, enumType.ast_None)
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (String.Compare(o__Assets.Item(o_VCOAsset.ID).Value, s_Data, True) = Nothing)
            End If
        Case "ast_role".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim e_Data As enumRole = clsAsset.enumRole.asr_None
                If Not o_DataReader.IsDBNull(i_Ordinal) Then e_Data = o_DataReader.GetInt32(i_Ordinal)
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault)
                ' Role and raw flag belong to the link, not the shared asset, so they are read
                ' from o_VCOAsset directly.
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (e_Data = o_VCOAsset.Role)
            End If
        Case "ast_raw".ToUpper
            If o_DataReader.IsDBNull(i_Ordinal) Then
                SQLValidateField = Not Me.HasVCOAssets
            Else
                SQLValidateField = False
                Dim b_Data As Boolean = False
                If Not o_DataReader.IsDBNull(i_Ordinal) Then b_Data = o_DataReader.GetBoolean(i_Ordinal)
                Dim o_VCOAsset As clsVCOAsset = VCOAssets.GetItem(clsAsset.enumRole.asr_None, TriState.UseDefault)
                If o_VCOAsset IsNot Nothing Then SQLValidateField = (b_Data = o_VCOAsset.Raw)
            End If
        End Select
    End Function             'SQLValidateField

    Private s__OrderingColumnName As String = String.Empty
    ''' <summary>
    ''' Setting a non-empty name also raises IsOrderingColumn. An empty name leaves the flag as it
    ''' was, so only the IsOrderingColumn setter can lower it.
    ''' </summary>
    Friend Property OrderingColumnName As String
        Get
            Return s__OrderingColumnName
        End Get
        Set(value As String)
            s__OrderingColumnName = value
            If s__OrderingColumnName.Length > 0 Then
                b__IsOrderingColumn = True
            End If
        End Set
    End Property
    Private b__IsOrderingColumn As Boolean = False
    Friend Property IsOrderingColumn As Boolean
        Get
            Return b__IsOrderingColumn
        End Get
        Set(value As Boolean)
            b__IsOrderingColumn = value
        End Set
    End Property

    '################################################
    '###### GhostVCO
    Friend ReadOnly Property HasGhostVCO As Boolean
        Get
            ' True only once the ghost exists and has a guid. Reading GhostVCO would create an
            ' empty one, which this test avoids.
            HasGhostVCO = False
            If o__GhostVCO IsNot Nothing Then HasGhostVCO = GhostVCO.VCOGuid <> System.Guid.Empty
        End Get
    End Property
    ''' <summary>
    ''' A companion record created on demand with no source document but the same asset table;
    ''' Destroy tears it down with this object.
    ''' </summary>
    Friend ReadOnly Property GhostVCO As clsVCO
        Get
            If o__GhostVCO Is Nothing Then
                o__GhostVCO = New clsVCO(Nothing, o__Assets)
            End If
            GhostVCO = o__GhostVCO
        End Get
    End Property
    Private o__GhostVCO As clsVCO = Nothing

    '################################################
    '###### XML
#Region "       VCOXML"
    ''' <summary>
    ''' Getting serializes the current state through f_WriteXML. Setting parses into this object
    ''' through p_ReadXML, overwriting only fields present in the text and passing each asset
    ''' element to VCOAssets.Add.
    ''' </summary>
    Friend Property XML As String
        Get
            Return f_WriteXML()
        End Get
        Set(value As String)
            p_ReadXML(value)
        End Set
    End Property

    Private Function f_WriteXML() As String
        ' Writes the VCO as XML to a string instead of to a file.
        '
        ' Returns the string.

        Dim o_StringWriter As System.IO.StringWriter = Nothing
        Dim o_XMLTextWriter As Xml.XmlTextWriter = Nothing
        Try
            o_StringWriter = New System.IO.StringWriter
            ' Over a StringWriter the XML declaration reports UTF-16, the writer's encoding, and
            ' WriteStartDocument(True) marks the document standalone.
            o_XMLTextWriter = New Xml.XmlTextWriter(o_StringWriter)
            With o_XMLTextWriter
                .Formatting = System.Xml.Formatting.Indented
                .WriteStartDocument(True)

                ' The root element is named vco_pk and carries the identity and source-document
                ' fields as attributes; p_ReadXML expects exactly these attribute names.
                .WriteStartElement("vco_pk")

                .WriteAttributeString("vco_guid", Me.VCOGuid.ToString)
                .WriteAttributeString("sd_id", Me.SourceDocID.ToString)
                .WriteAttributeString("sd_path", Me.SourceDocPath)
                .WriteAttributeString("sd_type", CInt(Me.SourceDocType).ToString)

                ' Summary, description and extended description are written as hash codes of their
                ' text, not the text itself. p_ReadXML stores those hash strings back into the
                ' same properties.
                .WriteAttributeString("vco_summary", Me.Summary.GetHashCode.ToString)
                If HasDescription Then .WriteElementString("vco_description", Me.Description.GetHashCode.ToString)
                If HasXDescription Then .WriteElementString("vco_xdescription", Me.XDescription.GetHashCode.ToString)

                ' Only the raw forms of committed, priority and the dates are written; explicit
                ' overrides do not appear in the XML.
                If HasCommittedRaw Then .WriteElementString("vco_committed_raw", System.Xml.XmlConvert.ToString(Me.CommittedRaw))
                If Me.Deadline Then .WriteElementString("vco_deadline", System.Xml.XmlConvert.ToString(Me.Deadline))
                If HasPercentComplete Then .WriteElementString("vco_percent", Me.PercentComplete.ToString)
                If HasPriorityRaw Then .WriteElementString("vco_priority_raw", Me.PriorityRaw.ToString)
                If HasDTStartRaw Then .WriteElementString("vco_dtstart_raw", Format(Me.DTStartRaw, o_G.Options.DateStorageFormat))
                If HasDTEndRaw Then .WriteElementString("vco_dtend_raw", Format(Me.DTEndRaw, o_G.Options.DateStorageFormat))
                If IsRecurring Then
                    .WriteElementString("vco_rt_period", RTPeriod.ToString)
                    .WriteElementString("vco_rt_interval", CInt(Me.RTInterval).ToString)
                End If

                ' On read this goes through the provisional setter. A Project or Subproject type
                ' therefore only takes effect when a vco_percent element is present as well;
                ' without one the record becomes a Journal.
                .WriteElementString("vco_type", CInt(Me.VCOType).ToString)

                .WriteElementString("vco_readonly", System.Xml.XmlConvert.ToString(Me.VCOReadOnly))

                Dim l_VCOAssets As New List(Of clsVCOAsset)
                ' Only links that GetList returns for asr_None and TriState.True are written, each
                ' by p_WriteVCOAsset.
                If VCOAssets.GetList(l_VCOAssets, clsAsset.enumRole.asr_None, TriState.True) Then
                    For Each o_VCOAsset As clsVCOAsset In l_VCOAssets
                        p_WriteVCOAsset(o_XMLTextWriter, o_VCOAsset)
                    Next
                End If

                .WriteEndElement()

                f_WriteXML = o_StringWriter.ToString
            End With

        Catch ex As Exception
            ' Any failure is reported through p_HandleError and yields an empty string instead of
            ' partial XML.
            p_HandleError("In clsVCO.f_WriteXML()", "Exception", ex)
            f_WriteXML = String.Empty
        Finally
            o_XMLTextWriter = Nothing
            o_StringWriter.Dispose()
            o_StringWriter = Nothing
        End Try

    End Function            'f_WriteXML
    Private Sub p_WriteVCOAsset(o_XMLTextWriter As Xml.XmlTextWriter, o_VCOAsset As clsVCOAsset)
        ' Writes the ast_value content as a node, then the rest of the VCOAsset as Attributes inside that node.
        ' The name of the node is "ast_value".
        ' The value of the node is the string value of the asset.
        ' The attributes are:  type, inherit, format, role, raw

        With o_XMLTextWriter
            ' Nothing is written when the asset table is missing or the link's ID is not found in
            ' it, so such links drop out of the XML.
            If Me.o__Assets IsNot Nothing Then
                Dim o_Asset As clsAsset = o__Assets.Item(o_VCOAsset.ID)
                If o_Asset IsNot Nothing Then
                    .WriteStartElement("ast_value")
                    .WriteAttributeString("ast_type", CInt(o_Asset.Type).ToString)
                    .WriteAttributeString("ast_inherit", System.Xml.XmlConvert.ToString(o_Asset.Inheritable))
                    .WriteAttributeString("ast_format", CInt(o_Asset.Format).ToString)

                    .WriteAttributeString("ast_role", CInt(o_VCOAsset.Role).ToString)
                    .WriteAttributeString("ast_raw", System.Xml.XmlConvert.ToString(o_VCOAsset.Raw))

                    ' The asset value becomes the element text, which XmlTextWriter escapes;
                    ' p_ReadXML reads it back with ReadElementString.
                    .WriteString(o_Asset.Value)

                    .WriteEndElement()
                End If
            End If
        End With

    End Sub                 'p_WriteVCOAsset
    ''' <summary>
    ''' Parses text in the shape f_WriteXML produces, element by element. Each recognised element or
    ''' attribute is applied through the property setters, so their range checks and the
    ''' provisional-type rule apply.
    ''' </summary>
    Private Sub p_ReadXML(ByRef s_VCOXML As String)
        Try
            Dim o_XMLTextReader As New Xml.XmlTextReader(New System.IO.StringReader(s_VCOXML))
            ' With no resolver, DTDs and external entities named in the text are not fetched.
            o_XMLTextReader.XmlResolver = Nothing
            ' Each handler either reads attributes or consumes the element with ReadElementString.
            ' Element names not listed are passed over.
            Do While o_XMLTextReader.Read
                Select Case o_XMLTextReader.NodeType
                Case System.Xml.XmlNodeType.Element
                    'If we have an element we load them based on their value
                    Select Case o_XMLTextReader.Name

                    Case "vco_pk"
                        ' Each attribute is optional, and a missing one leaves its field
                        ' unchanged. Guid.Parse and XmlConvert throw on malformed text, which ends
                        ' the whole read in the Catch.
                        If Not o_XMLTextReader.HasAttributes Then Exit Select
                        Dim s_Attribute As String = String.Empty
                        s_Attribute = o_XMLTextReader.GetAttribute("vco_guid")
                        If s_Attribute IsNot Nothing Then Me.VCOGuid = System.Guid.Parse(s_Attribute)
                        s_Attribute = o_XMLTextReader.GetAttribute("sd_id")
                        If s_Attribute IsNot Nothing Then Me.SourceDocID = System.Xml.XmlConvert.ToInt32(s_Attribute)
                        s_Attribute = o_XMLTextReader.GetAttribute("sd_path")
                        If s_Attribute IsNot Nothing Then Me.SourceDocPath = s_Attribute
                        s_Attribute = o_XMLTextReader.GetAttribute("sd_type")
                        If s_Attribute IsNot Nothing Then Me.SourceDocType = System.Xml.XmlConvert.ToInt32(s_Attribute)
                        s_Attribute = o_XMLTextReader.GetAttribute("vco_summary")
                        If s_Attribute IsNot Nothing Then Me.Summary = s_Attribute

                    Case "vco_description"
                        Me.Description = o_XMLTextReader.ReadElementString

                    Case "vco_xdescription"
                        Me.XDescription = o_XMLTextReader.ReadElementString

                    Case "vco_committed_raw"
                        Me.CommittedRaw = System.Xml.XmlConvert.ToBoolean(o_XMLTextReader.ReadElementString)

                    Case "vco_deadline"
                        Me.Deadline = System.Xml.XmlConvert.ToBoolean(o_XMLTextReader.ReadElementString)

                    Case "vco_committed"
                        ' f_WriteXML never emits vco_committed or vco_priority, but text
                        ' containing them is still applied through the explicit setters.
                        Me.Committed = System.Xml.XmlConvert.ToBoolean(o_XMLTextReader.ReadElementString)

                    Case "vco_percent"
                        Me.PercentComplete = System.Xml.XmlConvert.ToInt32(o_XMLTextReader.ReadElementString)

                    Case "vco_priority_raw"
                        Me.PriorityRaw = System.Xml.XmlConvert.ToInt32(o_XMLTextReader.ReadElementString)

                    Case "vco_priority"
                        Me.Priority = System.Xml.XmlConvert.ToInt32(o_XMLTextReader.ReadElementString)

                    Case "vco_dtstart_raw"
                        Dim d_Date As Date
                        ' Dates must match the configured storage format exactly. On a mismatch
                        ' the raw date keeps its old value and no error is raised.
                        If Date.TryParseExact(o_XMLTextReader.ReadElementString, o_G.Options.DateStorageFormat, Nothing, Globalization.DateTimeStyles.None, d_Date) Then
                            Me.DTStartRaw = d_Date
                        End If
                    Case "vco_dtend_raw"
                        Dim d_Date As Date
                        If Date.TryParseExact(o_XMLTextReader.ReadElementString, o_G.Options.DateStorageFormat, Nothing, Globalization.DateTimeStyles.None, d_Date) Then
                            Me.DTEndRaw = d_Date
                        End If

                    Case "vco_rt_period"
                        Me.RTPeriod = System.Xml.XmlConvert.ToInt32(o_XMLTextReader.ReadElementString)

                    Case "vco_rt_interval"
                        Me.RTInterval = System.Xml.XmlConvert.ToInt32(o_XMLTextReader.ReadElementString)


                    Case "vco_type"
                        ' Goes through the VCOType setter, so this only records a provisional
                        ' type, as described at the getter.
                        Me.VCOType = System.Xml.XmlConvert.ToInt32(o_XMLTextReader.ReadElementString)

                    Case "vco_readonly"
                        Me.VCOReadOnly = System.Xml.XmlConvert.ToBoolean(o_XMLTextReader.ReadElementString)

                    Case "ast_value"
                        ' An asset element needs all five attributes, and missing any one skips
                        ' it. The attribute strings convert to the enums by their numeric text.
                        If Not o_XMLTextReader.HasAttributes Then Exit Select

                        Dim s_Attribute As String = String.Empty
                        s_Attribute = o_XMLTextReader.GetAttribute("ast_type")
                        If s_Attribute IsNot Nothing Then
                            Dim e_AssetType As clsAsset.enumType = s_Attribute
                            s_Attribute = o_XMLTextReader.GetAttribute("ast_inherit")
                            If s_Attribute IsNot Nothing Then
                                Dim b_AssetInheritable As Boolean = System.Xml.XmlConvert.ToBoolean(s_Attribute)
                                s_Attribute = o_XMLTextReader.GetAttribute("ast_format")
                                If s_Attribute IsNot Nothing Then
                                    Dim e_AssetFormat As clsAsset.enumFormat = s_Attribute
                                    s_Attribute = o_XMLTextReader.GetAttribute("ast_role")
                                    If s_Attribute IsNot Nothing Then
                                        Dim e_AssetRole As clsAsset.enumRole = s_Attribute
                                        s_Attribute = o_XMLTextReader.GetAttribute("ast_raw")
                                        If s_Attribute IsNot Nothing Then
                                            Dim b_AssetRaw As Boolean = System.Xml.XmlConvert.ToBoolean(s_Attribute)
                                            ' ReadElementString is called only after the
                                            ' attributes are read, because it moves the reader
                                            ' past the element.
                                            Dim s_AssetValue As String = o_XMLTextReader.ReadElementString
                                            ' Only tags and contacts are recreated; other asset
                                            ' types are read and discarded. A contact's value also
                                            ' becomes its name, and its inheritable flag is passed
                                            ' as Nothing, which is False.
                                            Select Case e_AssetType
                                            Case enumType.ast_Tag
                                                VCOAssets.Add(e_AssetRole, b_AssetRaw, e_AssetType, e_AssetFormat, b_AssetInheritable, s_AssetValue, "", "", "", "")
                                            Case enumType.ast_Contact
                                                VCOAssets.Add(e_AssetRole, b_AssetRaw, e_AssetType, e_AssetFormat, Nothing, s_AssetValue, "", s_AssetValue, "", "")
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End Select
                End Select
            Loop
            o_XMLTextReader.Close()
            o_XMLTextReader = Nothing

        Catch ex As Exception
            ' Fields parsed before the failure keep their new values; the rest of the text is not
            ' applied.
            p_HandleError("In clsVCO.p_ReadXML()", "Exception", ex)

        End Try

    End Sub     'p_ReadXML
#End Region 'XML


    ''' <summary>
    ''' Appends HTML table rows describing this record to sb_Dump. When s_Header is non-empty, a
    ''' caption row and a bold label row come first, then one data row. String.Format fills the
    ''' numbered placeholders from s_Data, indexed by enumDVN.
    ''' </summary>
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder, s_Header As String)
        Dim s__StartRow As String = ""
        Dim s__ColumnHeading As String = ""
        Dim s_Data() As String = {}

        ' enumDVN has 14 members, Header = 0 through HyperlinkUrls = 13, so this is 13: both the
        ' count of data columns and the highest index.
        Dim i_MaxColumnsInDump As Integer = System.Enum.GetValues(GetType(enumDVN)).Length - 1

        s__ColumnHeading &= "<tr>"
        ' Column templates start at DocumentGuid (1), leaving placeholder 0 for the caption row
        ' only.
        For i_DVN As Integer = enumDVN.DocumentGuid To i_MaxColumnsInDump
            s__ColumnHeading &= "<td valign=""top"">{" & i_DVN.ToString & "}</td>"
        Next
        s__ColumnHeading &= "</tr>"

        ' The caption cell spans all 13 data columns and uses placeholder {0}, the Header slot.
        s__StartRow = "<tr><td colspan=" & i_MaxColumnsInDump.ToString & ">{" & CInt(clsVCO.enumDVN.Header).ToString & "}</td></tr>" & vbCrLf & s__ColumnHeading

        ' ReDim with upper bound 13 gives 14 slots, one per enumDVN member.
        ReDim s_Data(i_MaxColumnsInDump)

        If s_Header.Length > 0 Then
            s_Data(clsVCO.enumDVN.Header) = String.Format("<b>{0}</b>", s_Header)

            s_Data(clsVCO.enumDVN.DocumentGuid) = String.Format("<b>{0}</b>", "Doc Guid")
            s_Data(clsVCO.enumDVN.Guid) = String.Format("<b>{0}</b>", "VCO Guid")
            s_Data(clsVCO.enumDVN.Name) = String.Format("<b>{0}</b>", "VCO Name")

            s_Data(clsVCO.enumDVN.NextAction) = String.Format("<b>{0}</b>", "Next Action")

            s_Data(clsVCO.enumDVN.TaskPercent) = String.Format("<b>{0}</b><br>(Raw)", "%")
            s_Data(clsVCO.enumDVN.TaskPriority) = String.Format("<b>{0}</b><br>(Raw)", "Prio")
            s_Data(clsVCO.enumDVN.Committed) = String.Format("<b>{0}</b><br>(Raw)", "Comm")
            s_Data(clsVCO.enumDVN.TaskStartDate) = String.Format("<b>{0}</b><br>(Raw)", "Start")
            s_Data(clsVCO.enumDVN.TaskDueDate) = String.Format("<b>{0}</b><br>(Raw)", "Due")

            s_Data(clsVCO.enumDVN.TaskResources) = String.Format("<b>{0}</b><br>(Raw)", "Resources")

            s_Data(clsVCO.enumDVN.TaskPredecessorGuids) = String.Format("<b>{0}</b>", "Predecessors")
            s_Data(clsVCO.enumDVN.TaskSuccessorGuids) = String.Format("<b>{0}</b>", "Successors")

            s_Data(clsVCO.enumDVN.HyperlinkUrls) = String.Format("<b>{0}</b>", "Hyperlinks")

            sb_Dump.AppendLine(String.Format(s__StartRow, s_Data))
        End If

        '---------------------------------------------------------

        For i_DVN As Integer = enumDVN.Header To i_MaxColumnsInDump
            ' Every cell starts as a non-breaking space, so columns left without data, such as
            ' resources and hyperlinks, still render as empty cells.
            s_Data(i_DVN) = "&nbsp;"
        Next

        ' Uses the SourceDoc property, so the document may be resolved by ID here, and a record
        ' with no resolvable document cannot be dumped.
        s_Data(enumDVN.DocumentGuid) = String.Format("{0}", SourceDoc.DocumentID.ToString)

        ' The shortened guid is also emitted as an anchor name, making the row addressable by that
        ' value.
        s_Data(enumDVN.Guid) = String.Format("<a name=""{0}""></a>{0}", Utilities.f_ShortenGuid(Me.VCOGuid))
        s_Data(enumDVN.Name) = String.Format("{0}", Me.Summary)

        s_Data(enumDVN.NextAction) = String.Format("{0}", Me.NextAction.ToString)

        If Me.HasPercentComplete Then s_Data(clsVCO.enumDVN.TaskPercent) = String.Format("{0}%", Me.PercentComplete.ToString)
        If Me.HasPriority Then
            s_Data(clsVCO.enumDVN.TaskPriority) = String.Format("{0}", Me.Priority.ToString)
            ' The raw value is shown in parentheses only when it is set and differs. Example:
            ' priority 3 with raw 5 prints "3<br>(5)", and with raw 3 just "3".
            If Me.PriorityRaw <> Me.Priority And Me.HasPriorityRaw Then s_Data(clsVCO.enumDVN.TaskPriority) &= String.Format("<br>({0})", Me.PriorityRaw.ToString)
        End If
        If Me.HasCommitted Then
            s_Data(clsVCO.enumDVN.Committed) = String.Format("{0}", Me.Committed.ToString)
            If Me.CommittedRaw <> Me.Committed And Me.HasCommittedRaw Then s_Data(clsVCO.enumDVN.Committed) &= String.Format("<br>({0})", Me.CommittedRaw.ToString)
        End If

        If Me.HasDTStart Then
            s_Data(clsVCO.enumDVN.TaskStartDate) = String.Format("{0}", Format(Me.DTStart, o_G.Options.DateDisplayFormat))
            If Me.DTStartRaw <> Me.DTStart And Me.HasDTStartRaw Then s_Data(clsVCO.enumDVN.TaskStartDate) &= String.Format("<br>({0})", Format(Me.DTStartRaw, o_G.Options.DateDisplayFormat))
        End If
        If Me.HasDTEnd Then
            s_Data(clsVCO.enumDVN.TaskDueDate) = String.Format("{0}", Format(Me.DTEnd, o_G.Options.DateDisplayFormat))
            If Me.DTEndRaw <> Me.DTEnd And Me.HasDTEndRaw Then s_Data(clsVCO.enumDVN.TaskDueDate) &= String.Format("<br>({0})", Format(Me.DTEndRaw, o_G.Options.DateDisplayFormat))
        End If

        ' Predecessor and successor cells are written as empty lists.
        s_Data(clsVCO.enumDVN.TaskPredecessorGuids) = "<ul>"
        s_Data(clsVCO.enumDVN.TaskPredecessorGuids) &= "</ul>"
        s_Data(clsVCO.enumDVN.TaskSuccessorGuids) = "<ul>"
        s_Data(clsVCO.enumDVN.TaskSuccessorGuids) &= "</ul>"

        ' The data row uses only the column template, so slot 0 is not printed here.
        sb_Dump.AppendLine(String.Format(s__ColumnHeading, s_Data))

    End Sub

End Class
