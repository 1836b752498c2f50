Option Explicit On
Option Strict On

Imports Mindjet.MindManager.Interop

''' <summary>
''' This wraps a clsVCO as either a topic or a relationship, with parent and child links and cached
''' viability and edit state.
''' </summary>
Friend Class clsVCOWrapper
#Region "Class-level variables"

    ''' <summary>
    ''' This fixes the column order in Dump. Header must stay 0, and the hard-coded header indices
    ''' follow this order.
    ''' </summary>
    Private Enum enumDVN As Integer
        Header = 0
        Type
        IsBlocked
        IsExcluded
        IsViable
        Name
        Guid
        Parent
        Children
    End Enum

    Friend Enum enumVCOWrapperType As Integer
        cwt_None
        cwt_Topic
        cwt_Relationship
    End Enum

    Private o__VCO As clsVCO
    Private e__WrapperType As enumVCOWrapperType = enumVCOWrapperType.cwt_None
    ''' <summary>
    ''' UseDefault means IsViable has not been computed yet.
    ''' </summary>
    Private b__IsViable As TriState = TriState.UseDefault
    Private o__ParentWrapper As clsVCOWrapper = Nothing
    Private o__ChildWrappers As List(Of clsVCOWrapper) = Nothing
    Private b__IsBlocked As Boolean = False 'IsBlocked is true if the VCO was blocked by inheritance from its parent or blocked in the option page for reasons unrelated to cyclic relationships.
    Private b__IsExcluded As Boolean = False 'IsExcluded is true if the VCO was manually excluded in the option page.
    ''' <summary>
    ''' These hold the start (0) and end (1) topic guids; the upper bound of 1 gives two elements.
    ''' </summary>
    Private k__ConnectionGuid(1) As Guid
    ''' <summary>
    ''' UseDefault means the arrow state at that end has not been set yet.
    ''' </summary>
    Private b__ConnectionHasArrow() As TriState = New TriState() {TriState.UseDefault, TriState.UseDefault}
    ''' <summary>
    ''' UseDefault means the edit state has not been computed yet.
    ''' </summary>
    Private b__HasVCOEdits As TriState = TriState.UseDefault

#End Region

#Region "Constructor"

    Friend Sub New(ByVal o_VCO As clsVCO, _
                   ByVal e_WrapperType As enumVCOWrapperType)

        o__VCO = o_VCO
        e__WrapperType = e_WrapperType

    End Sub

#End Region

#Region "Class-level methods"

    ''' <summary>
    ''' Only this wrapper's references are dropped. Child wrappers and the VCO are not destroyed.
    ''' </summary>
    Friend Sub Destroy()

        o__VCO = Nothing
        o__ParentWrapper = Nothing

        If Not o__ChildWrappers Is Nothing Then
            For i As Integer = 0 To (o__ChildWrappers.Count - 1)
                o__ChildWrappers.Item(i) = Nothing
            Next i
            o__ChildWrappers.Clear()
            o__ChildWrappers = Nothing
        End If

    End Sub

#End Region

#Region "Any wrapper type"

    Friend ReadOnly Property WrapperType() As enumVCOWrapperType
        Get

            Return e__WrapperType

        End Get
    End Property

    Friend ReadOnly Property VCO() As clsVCO
        Get

            Return o__VCO

        End Get
    End Property

    Friend ReadOnly Property HasParentWrapper() As Boolean
        Get

            Return (Not o__ParentWrapper Is Nothing)

        End Get
    End Property

    ''' <summary>
    ''' Setting the parent does not add this wrapper to the parent's children. Both links are kept
    ''' separately.
    ''' </summary>
    Friend Property ParentWrapper() As clsVCOWrapper
        Get
            Return o__ParentWrapper
        End Get
        Set(ByVal value As clsVCOWrapper)
            o__ParentWrapper = value
        End Set
    End Property

    Friend ReadOnly Property HasChildWrappers() As Boolean
        Get

            Dim b_Return As Boolean = False

            If Not o__ChildWrappers Is Nothing Then
                b_Return = (o__ChildWrappers.Count > 0)
            End If

            Return b_Return

        End Get
    End Property

    ''' <summary>
    ''' Reading ChildWrappers creates an empty list on demand, whereas HasChildWrappers does not.
    ''' </summary>
    Friend ReadOnly Property ChildWrappers() As List(Of clsVCOWrapper)
        Get

            If o__ChildWrappers Is Nothing Then
                o__ChildWrappers = New List(Of clsVCOWrapper)
            End If

            Return o__ChildWrappers

        End Get
    End Property

    ''' <summary>
    ''' clsVCOWrapper does not override Equals, so duplicates are detected by reference.
    ''' </summary>
    Friend Sub AddChildWrapper(ByVal o_ChildWrapper As clsVCOWrapper)

        If Not ChildWrappers.Contains(o_ChildWrapper) Then
            ChildWrappers.Add(o_ChildWrapper)
        End If

    End Sub

    Default Friend Property ConnectionGuid(ByVal i_Index As Integer) As Guid
        'Only for cwts of type cwt_Relationship
        Get

            Dim g_Return As Guid = Guid.Empty

            ' An index outside 0 to 1 returns Guid.Empty. The setter ignores such an index without
            ' error.
            If i_Index >= 0 And i_Index <= 1 Then
                g_Return = Me.k__ConnectionGuid(i_Index)
            End If

            Return g_Return

        End Get
        Set(ByVal g_ConnectionGuid As Guid)
            'only for relationships

            If i_Index >= 0 And i_Index <= 1 Then
                Me.k__ConnectionGuid(i_Index) = g_ConnectionGuid
            End If

        End Set
    End Property

    Friend Property ConnectionHasArrow(ByVal i_Index As Integer) As TriState
        'Only for cwts of type cwt_Relationship
        Get

            Dim e_Return As TriState = TriState.UseDefault

            ' An index outside 0 to 1 reads as UseDefault, which keeps the relationship
            ' non-viable.
            If i_Index >= 0 And i_Index <= 1 Then
                e_Return = Me.b__ConnectionHasArrow(i_Index)
            End If

            Return e_Return

        End Get
        Set(ByVal b_HasArrow As TriState)
            'only for relationships

            If i_Index >= 0 And i_Index <= 1 Then
                Me.b__ConnectionHasArrow(i_Index) = b_HasArrow
            End If

        End Set
    End Property

#End Region

#Region "Within exclusions and loops"

    Friend ReadOnly Property IsViable() As Boolean
        Get

            ' The viability result is computed on the first read and then cached. Later changes to
            ' IsExcluded, IsBlocked, the arrows or the connection guids do not change it.
            ' Blocking, exclusion and both connection ends must therefore be set before anything
            ' reads IsViable, including ConnectDependencies and Dump.
            If Me.b__IsViable <> TriState.UseDefault Then GoTo DoFunctionals

            ' The result starts as False before the Select, so cwt_None wrappers and any branch
            ' that does not set it are cached as non-viable.
            Me.b__IsViable = TriState.False

            Select Case Me.WrapperType
                Case enumVCOWrapperType.cwt_Topic
                    'All VCOs that have a Guid and pass exclusion criteria are viable.
                    If Not (Me.IsExcluded OrElse Not Me.VCO.HasVCOGuid) Then

                        ' Or evaluates both flags. With journals scanned, any topic with a guid
                        ' that is not excluded is viable, whether or not it is a task.
                        If Me.VCO.SourceDoc.ScanJournals _
                                Or ConnectFunctions.o_G.Options.ScanJournals Then
                            'One or other of these is true if the Journals flags are included for processing.
                            Me.b__IsViable = TriState.True

                        ElseIf Me.VCO.IsATask Then
                            'Task VCOs are always viable
                            Me.b__IsViable = TriState.True

                        End If

                    End If

                Case enumVCOWrapperType.cwt_Relationship
                    ' A relationship is viable only when both arrow states are known and differ,
                    ' meaning exactly one end has an arrow, and both end guids are set. For
                    ' example, arrows (True, False) are viable, while (True, True) or (UseDefault,
                    ' False) are not.
                    If Not (Me.ConnectionHasArrow(0) = TriState.UseDefault) _
                            And Not (Me.ConnectionHasArrow(1) = TriState.UseDefault) _
                            AndAlso Me.ConnectionHasArrow(0) <> Me.ConnectionHasArrow(1) _
                            And Not (Me.ConnectionGuid(0) = Guid.Empty) _
                            And Not (Me.ConnectionGuid(1) = Guid.Empty) Then
                        'And the two TopicVCOs at either end must have been found.
                        Me.b__IsViable = TriState.True
                    End If

            End Select

DoFunctionals:
            Return f_TristateToBool(Me.b__IsViable)

        End Get
    End Property

    Friend Property IsBlocked() As Boolean
        Get
            Return Me.b__IsBlocked
        End Get
        Set(ByVal value As Boolean)
            Me.b__IsBlocked = value
        End Set
    End Property

    Friend Property IsExcluded() As Boolean
        Get
            ' Blocked wrappers also count as excluded. Setting IsExcluded to False does not clear
            ' blocking.
            Return (Me.b__IsExcluded Or Me.b__IsBlocked)
        End Get
        Set(ByVal value As Boolean)
            Me.b__IsExcluded = value
        End Set
    End Property

#End Region

#Region "Complex properties"

    Friend Sub ConnectDependencies(ByVal o_Wrappers As Dictionary(Of Guid, clsVCOWrapper))
        'Only for connections of class TopicTopicVCO or cwts of type cwt_Relationship
        'By definition, all TopicTopicVCOs and all cwts of type cwt_Relationship connect two topics in the dataset.
        'Dependencies will be under the control of the FunnelTimelines option.

        'Note connections to CentralTopicVCOs, to files with no inbound connections and to other non-topics cannot be dependencies.

        Select Case Me.WrapperType

            ' A task topic becomes a predecessor of its nearest ancestor task. The parent then
            ' cannot be the next action while this child is incomplete.
            Case enumVCOWrapperType.cwt_Topic
                'With this wrapper type, we create a dependency back to this VCO by looking at the first task parent iff we are funnelling timelines:

                If ConnectFunctions.o_G.Options.FunnelTimelines _
                        AndAlso Me.VCO.IsATask Then
                    'Search for the parent task.
                    Dim o_ParentTask As clsVCOWrapper = Me.ParentWrapper
                    Dim o_FirstParentTask As clsVCOWrapper = Nothing
                    ' Non-viable or non-task topic ancestors are passed over. The walk stops at
                    ' the first ancestor that is a viable task.
                    Do While Not (o_ParentTask Is Nothing)
                        If o_ParentTask.WrapperType = enumVCOWrapperType.cwt_Topic Then
                            'Note that only the closest parent will do, because the dependency
                            'storage array is only dimensioned size-1: all others are redundant.
                            If o_ParentTask.IsViable _
                                    And o_ParentTask.VCO.IsATask Then
                                'o_ParentTask is a task viable in terms of Duration Mode calculations.
                                o_FirstParentTask = o_ParentTask
                                Exit Do
                            Else
                                o_ParentTask = o_ParentTask.ParentWrapper
                            End If
                        End If
                    Loop
                    If Not o_FirstParentTask Is Nothing Then
                        o_FirstParentTask.VCO.AddTaskPredecessorGuid(Me.VCO.VCOGuid)
                        Me.VCO.AddTaskSuccessorGuid(o_FirstParentTask.VCO.VCOGuid)
                    End If
                    o_ParentTask = Nothing
                    o_FirstParentTask = Nothing
                    'No else is required
                End If

            ' Both ends must be keys of o_Wrappers and must be viable task topics. Otherwise no
            ' dependency is added and nothing is thrown.
            Case enumVCOWrapperType.cwt_Relationship
                If o_Wrappers.ContainsKey(Me.ConnectionGuid(0)) Then
                    Dim o_Start As clsVCOWrapper = o_Wrappers.Item(Me.ConnectionGuid(0))
                    If o_Start.WrapperType = enumVCOWrapperType.cwt_Topic _
                                  AndAlso o_Start.IsViable _
                                  AndAlso o_Start.VCO.IsATask Then
                        If o_Wrappers.ContainsKey(Me.ConnectionGuid(1)) Then
                            Dim o_End As clsVCOWrapper = o_Wrappers.Item(Me.ConnectionGuid(1))
                            If o_End.WrapperType = enumVCOWrapperType.cwt_Topic _
                                            AndAlso o_End.IsViable _
                                            AndAlso o_End.VCO.IsATask Then
                                ' An arrow at end 0 makes the start depend on the end, so the end
                                ' becomes the start's predecessor. An arrow at end 1 gives the
                                ' reverse. If both were True, only this first branch would run.
                                If f_TristateToBool(Me.ConnectionHasArrow(0)) Then
                                    'Predecessor to start = successor from end
                                    o_Start.VCO.AddTaskPredecessorGuid(o_End.VCO.VCOGuid)
                                    o_End.VCO.AddTaskSuccessorGuid(o_Start.VCO.VCOGuid)
                                ElseIf f_TristateToBool(Me.ConnectionHasArrow(1)) Then
                                    o_End.VCO.AddTaskPredecessorGuid(o_Start.VCO.VCOGuid)
                                    o_Start.VCO.AddTaskSuccessorGuid(o_End.VCO.VCOGuid)
                                End If
                            End If
                            o_End = Nothing
                        End If
                    End If
                    o_Start = Nothing
                End If

        End Select

    End Sub

    ''' <summary>
    ''' ConnectDependencies must have run for all wrappers first, and every predecessor guid must be
    ''' a key of o_Wrappers.
    ''' </summary>
    Friend Sub CalculateNextAction(ByVal o_Wrappers As clsVCOWrappers)
        'Only for topic wrappers of class TopicVCO.
        'An incomplete task is the next action iff it has no uncommitted and/or higher 
        'priority (not absent), incomplete task postdecessors.
        'All completed and all non-task topic have NextAction = False.
        'Task properties must be ready and dependencies calculated before this is run

        Me.VCO.NextAction = False
        If Me.VCO.IsIncompleteTask Then
            Me.VCO.NextAction = True
            If Me.VCO.HasTaskPredecessorGuids Then
                Dim o_Predecessor As clsVCO
                For Each g_Predecessor As Guid In Me.VCO.TaskPredecessorGuids
                    o_Predecessor = o_Wrappers.Item(g_Predecessor).VCO
                    ' An incomplete predecessor holds this task back unless one of two things is
                    ' true. Either this task is committed and the predecessor is explicitly
                    ' uncommitted, or both have a priority and this task's number is lower. For
                    ' example, with this task at priority 2 and the predecessor at 5, the
                    ' predecessor is ignored. A predecessor with no committed flag at all still
                    ' holds the task back.
                    If o_Predecessor.IsIncompleteTask _
                            AndAlso Not (Me.VCO.HasCommitted _
                                         And Me.VCO.Committed _
                                         And (o_Predecessor.HasCommitted _
                                            And Not o_Predecessor.Committed)) _
                            AndAlso Not (Me.VCO.HasPriority _
                                         And o_Predecessor.HasPriority _
                                         And Me.VCO.Priority < o_Predecessor.Priority) Then
                        'If the postdecessor is uncommitted when we are committed, then it cannot be the next action.
                        'If the predecessor is a higher priority unfinished task, then we cannot proceed.
                        Me.VCO.NextAction = False
                        ' A single blocking predecessor is enough.
                        Exit For
                    End If
                    o_Predecessor = Nothing
                Next g_Predecessor
            End If
            'Note that incomplete milestones don't have next action either.
        End If

    End Sub

    ''' <summary>
    ''' Blocking passes downward in pre-order, so the parent is final before its children. Blocking
    ''' is only ever set by inheritance, never cleared.
    ''' </summary>
    Friend Sub InheritBlocking()
        'Only has meaning for TopicVCOs
        'Ensures that this VCO is flagged as blocked if its immediate parent is flagged as blocked.
        'However, a non-blocked parent does not force the unblocking of its children in this way.

        If Me.ParentWrapper IsNot Nothing AndAlso Not Me.IsBlocked Then
            Me.IsBlocked = Me.o__ParentWrapper.IsBlocked
        End If

        ' The field is read directly, so leaf wrappers do not allocate an empty list.
        If Not Me.o__ChildWrappers Is Nothing Then
            For Each o_ChildWrapper As clsVCOWrapper In Me.o__ChildWrappers
                o_ChildWrapper.InheritBlocking()
            Next o_ChildWrapper
        End If

    End Sub

    ''' <summary>
    ''' This walks the tree top-down, so each parent's values are final before its children read
    ''' them. It should be called on the top wrapper with Nothing. Only topic children are visited.
    ''' </summary>
    Friend Sub InheritGenericProperties(ByVal o_ParentWrapper As clsVCOWrapper)

        ' Ghost VCOs are not changed here, but their topic children are still visited below.
        If Not Me.VCO.HasGhostVCO Then
            'Can only propagate if the VCO exists in the current Document so PlatformID and ProjectGuid are real.

            With Me.VCO

                If Not (o_ParentWrapper Is Nothing) Then
                    Select Case .VCOType
                        ' Projects keep their own ProjectGuid. Subprojects take only the parent's
                        ' ProjectGuid, and all other types take both the ProjectGuid and the
                        ' SubprojectGuid.
                        Case clsVCO.enumVCOType.vct_Project
                            'Don't touch it.
                        Case clsVCO.enumVCOType.vct_Subproject
                            .ProjectGuid = o_ParentWrapper.VCO.ProjectGuid
                        Case Else 'All children
                            .ProjectGuid = o_ParentWrapper.VCO.ProjectGuid
                            .SubprojectGuid = o_ParentWrapper.VCO.SubprojectGuid
                    End Select
                End If

                'Inherit tags and contexts from parent, as for resource inheritance. 
                'Tracking Tags and Contexts by names avoids bugs in v3 and v4 whereby
                'Integrity Guids were not propagated deeply when creating ghosts in the 
                'target document. 

                If Not (o_ParentWrapper Is Nothing) Then
                    Dim o_OwnFoci As New List(Of clsVCOAsset)
                    Dim o_InheritableFoci As New List(Of clsVCOAsset)
                    .VCOAssets.GetList(o_OwnFoci, clsAsset.enumRole.asr_None, TriState.True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_None, TriState.True)
                    If o_ParentWrapper.VCO.VCOAssets.GetList(o_InheritableFoci, clsAsset.enumRole.asr_None, TriState.UseDefault, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_None, TriState.True) Then

                        For Each o_InheritableFocus As clsVCOAsset In o_InheritableFoci
                            Dim b_Inherit As Boolean = False

                            Dim e_InheritableFocus As clsAsset.enumRole = o_InheritableFocus.Role
                            ' An unresolved role is decided by the asset's group, compared
                            ' case-insensitively. The T_AssetNameAreas group means InheritAdd and
                            ' the T_AssetNameContexts group means Inherit. Any other group, or an
                            ' asset missing from the source document, means NoInherit.
                            If e_InheritableFocus = clsAsset.enumRole.asr_Unresolved Then
                                e_InheritableFocus = clsAsset.enumRole.asr_NoInherit
                                If Me.VCO.SourceDoc.Assets.HasAsset(o_InheritableFocus.ID) Then
                                    If String.Compare(Me.VCO.SourceDoc.Assets.Item(o_InheritableFocus.ID).Group, My.Resources.T_AssetNameAreas, True) = 0 Then
                                        e_InheritableFocus = clsAsset.enumRole.asr_InheritAdd
                                    ElseIf String.Compare(Me.VCO.SourceDoc.Assets.Item(o_InheritableFocus.ID).Group, My.Resources.T_AssetNameContexts, True) = 0 Then
                                        e_InheritableFocus = clsAsset.enumRole.asr_Inherit
                                    End If
                                End If
                            End If

                            ' InheritAdd always adds the parent's tag. Inherit adds it only if the
                            ' child has no tag of its own in the same group. For example, a child
                            ' that already has a tag in the parent tag's group keeps its own tag
                            ' and does not get the parent's.
                            If e_InheritableFocus = clsAsset.enumRole.asr_InheritAdd Then
                                b_Inherit = True
                            ElseIf e_InheritableFocus = clsAsset.enumRole.asr_Inherit Then
                                b_Inherit = True
                                If Me.VCO.SourceDoc.Assets.HasAsset(o_InheritableFocus.ID) Then
                                    'Is there an own focus with the same Area?
                                    For Each o_OwnFocus As clsVCOAsset In o_OwnFoci
                                        If Me.VCO.SourceDoc.Assets.HasAsset(o_OwnFocus.ID) Then
                                            If String.Compare(Me.VCO.SourceDoc.Assets.Item(o_OwnFocus.ID).Group, Me.VCO.SourceDoc.Assets.Item(o_InheritableFocus.ID).Group, True) = 0 Then
                                                b_Inherit = False
                                                Exit For
                                            End If
                                        End If
                                    Next o_OwnFocus
                                End If
                            End If

                            If b_Inherit Then
                                ' The parent's original role is stored, not the resolved one. An
                                ' unresolved tag stays unresolved on the child and is resolved
                                ' again by group at the next level down.
                                .VCOAssets.Add(o_InheritableFocus.ID, o_InheritableFocus.Role, False)
                            End If

                        Next o_InheritableFocus

                    End If
                End If

                If ConnectFunctions.o_G.Options.AutoDelegation Then
                    'Tasks have exactly one Activity Owner if delegation is enabled in options. 
                    'Lack of "Activity Manager" means delegation to same Activity Owner as graph owner.
                    'Lack of Activity Owner means "My Map Resource".
                    'In sub-maps, if lack of Activity Owner or lack of Activity Manager, then inherit from parent

                    Dim i_ActivityOwner As Integer = .VCOAssets.Item(clsAsset.enumRole.asr_ActivityOwner, TriState.True)
                    Dim i_ActivityManager As Integer = .VCOAssets.Item(clsAsset.enumRole.asr_ActivityManager, TriState.True)

                    If o_ParentWrapper Is Nothing Then
                        ' The top task with no owner gets a contact named by Options.MyName as
                        ' owner, but only in documents that are not shared.
                        If i_ActivityOwner = 0 Then
                            'No owner -> My Map Resource
                            If Not (.SourceDoc.IsShared) Then
                                i_ActivityOwner = .VCOAssets.Add( _
                                        clsAsset.enumRole.asr_ActivityOwner, False, _
                                        clsAsset.enumType.ast_Contact, _
                                        clsAsset.enumFormat.asf_MindManagerResource, _
                                        False, ConnectFunctions.o_G.Options.MyName, "", _
                                        ConnectFunctions.o_G.Options.MyName, "", "")
                            End If 'Else you cannot add a new My Map Resource: the system will just create a new resource with the same name.
                        ElseIf Not (i_ActivityManager = 0) AndAlso Not (i_ActivityOwner = i_ActivityManager) Then
                            'Owner and manager delegation
                            .VCOAssets.Item(clsAsset.enumRole.asr_ActivityProvider, TriState.False) = i_ActivityOwner
                        End If

                    Else
                        ' With no own owner, the parent's owner, manager and provider are copied
                        ' as they are, including zero values.
                        If i_ActivityOwner = 0 Then
                            'Explicitly inherit
                            .VCOAssets.Item(clsAsset.enumRole.asr_ActivityOwner, TriState.False) = o_ParentWrapper.VCO.VCOAssets.Item(clsAsset.enumRole.asr_ActivityOwner, TriState.UseDefault)
                            .VCOAssets.Item(clsAsset.enumRole.asr_ActivityManager, TriState.False) = o_ParentWrapper.VCO.VCOAssets.Item(clsAsset.enumRole.asr_ActivityManager, TriState.UseDefault)
                            .VCOAssets.Item(clsAsset.enumRole.asr_ActivityProvider, TriState.False) = o_ParentWrapper.VCO.VCOAssets.Item(clsAsset.enumRole.asr_ActivityProvider, TriState.UseDefault)
                        Else
                            Dim i_ParentActivityOwner As Integer = o_ParentWrapper.VCO.VCOAssets.Item(clsAsset.enumRole.asr_ActivityOwner, TriState.UseDefault)
                            Dim i_ParentActivityManager As Integer = o_ParentWrapper.VCO.VCOAssets.Item(clsAsset.enumRole.asr_ActivityManager, TriState.UseDefault)
                            ' The owner is set but there is no manager. If the owner matches the
                            ' parent's owner, the parent's manager is taken, unless it is 0 or the
                            ' same person. Otherwise the parent's owner becomes the manager. For
                            ' example, with parent owner A and manager B, child owner A gets
                            ' manager B, and child owner C gets manager A. In both cases the owner
                            ' becomes the provider.
                            If i_ActivityManager = 0 Then
                                If i_ActivityOwner = i_ParentActivityOwner Then
                                    If Not (i_ActivityOwner = i_ParentActivityManager) And Not (i_ParentActivityManager = 0) Then
                                        .VCOAssets.Item(clsAsset.enumRole.asr_ActivityManager, TriState.False) = i_ParentActivityManager
                                        i_ActivityManager = i_ParentActivityManager
                                    End If
                                Else
                                    .VCOAssets.Item(clsAsset.enumRole.asr_ActivityManager, TriState.False) = i_ParentActivityOwner
                                    i_ActivityManager = i_ParentActivityOwner
                                End If
                                ' The provider is set to the owner whenever a non-zero manager
                                ' different from the owner exists, which marks delegation.
                                If Not (i_ActivityOwner = i_ActivityManager) And Not (i_ActivityManager = 0) Then
                                    .VCOAssets.Item(clsAsset.enumRole.asr_ActivityProvider, TriState.False) = i_ActivityOwner
                                End If
                            ElseIf Not (i_ActivityOwner = i_ActivityManager) Then
                                'Owner is not equal to manager. Delegation, work done by owner.
                                .VCOAssets.Item(clsAsset.enumRole.asr_ActivityProvider, TriState.False) = i_ActivityOwner
                            End If
                        End If
                    End If

                Else
                    Dim o_MyPartners As New List(Of clsVCOAsset)
                    If o_ParentWrapper Is Nothing Then
                        'There must be at least one partner for a topmost task,
                        'but partner inheritance does not occur for the topmost task.
                        If Not (.SourceDoc.IsShared) Then
                            ' GetList returning False is taken to mean no partners. The returned
                            ' ID is then added again with the partner role, using the same by-ID
                            ' call form that inheritance uses.
                            If Not .VCOAssets.GetList(o_MyPartners, clsAsset.enumRole.asr_ActivityPartner, TriState.True, clsAsset.enumType.ast_Contact, clsAsset.enumFormat.asf_None, TriState.UseDefault) Then
                                'Private document and no partners -> create new My Map Resource and make it the partner.
                                Dim i_NewPartnerID As Integer = .VCOAssets.Add( _
                                        clsAsset.enumRole.asr_ActivityPartner, False, _
                                        clsAsset.enumType.ast_Contact, _
                                        clsAsset.enumFormat.asf_MindManagerResource, _
                                        False, ConnectFunctions.o_G.Options.MyName, "", _
                                        ConnectFunctions.o_G.Options.MyName, "", "")
                                .VCOAssets.Add(i_NewPartnerID, clsAsset.enumRole.asr_ActivityPartner, False)
                            End If
                        Else
                            'Shared documents don't require partners where there are no explicit partners assigned.
                        End If

                    Else
                        ' A child inherits its parent's partners only when it has none of its own.
                        ' Parent partners whose asset is missing from this source document are
                        ' skipped.
                        If Not (.VCOAssets.GetList(o_MyPartners, clsAsset.enumRole.asr_ActivityPartner, TriState.UseDefault, clsAsset.enumType.ast_Contact, clsAsset.enumFormat.asf_None, TriState.UseDefault)) Then
                            'Only inherit parent's partners if there are none explicitly defined and if this is not the top map.

                            Dim o_ParentPartners As New List(Of clsVCOAsset)
                            o_ParentWrapper.VCO.VCOAssets.GetList(o_ParentPartners, clsAsset.enumRole.asr_ActivityPartner, TriState.UseDefault, clsAsset.enumType.ast_Contact, clsAsset.enumFormat.asf_None, TriState.UseDefault)
                            If o_ParentPartners.Count > 0 Then
                                For Each o_ParentPartner As clsVCOAsset In o_ParentPartners
                                    'No Role flags for inheritance of partners
                                    If .SourceDoc.Assets.HasAsset(o_ParentPartner.ID) Then
                                        .VCOAssets.Add(o_ParentPartner.ID, o_ParentPartner.Role, False)
                                    End If
                                Next o_ParentPartner
                            End If
                        End If
                    End If


                End If

                ' The top task defaults to committed. Lower tasks copy commitment only when the
                ' parent has a flag. Parents are processed before their children, so an inherited
                ' flag passes down any number of levels.
                If o_ParentWrapper Is Nothing Then
                    If Not (.HasCommitted) Then
                        .Committed = True
                    End If
                Else
                    If Not (.HasCommitted) _
                            AndAlso o_ParentWrapper.VCO.HasCommitted Then
                        .Committed = o_ParentWrapper.VCO.Committed
                    End If
                End If

                ' Priority is inherited the same way, but the top task is never given a default.
                If Not (o_ParentWrapper Is Nothing) _
                        AndAlso Not .HasPriority _
                        AndAlso o_ParentWrapper.VCO.HasPriority Then
                    .Priority = o_ParentWrapper.VCO.Priority
                End If

            End With

            ' From here on, children inherit from this wrapper. When this VCO has a ghost, the
            ' block above is skipped and the caller's wrapper is passed down unchanged, so
            ' children inherit from the nearest ancestor without a ghost.
            o_ParentWrapper = Me

        End If

        If Me.HasChildWrappers Then
            For Each o_ChildWrapper As clsVCOWrapper In Me.ChildWrappers
                If o_ChildWrapper.WrapperType = enumVCOWrapperType.cwt_Topic Then
                    o_ChildWrapper.InheritGenericProperties(o_ParentWrapper)
                End If
            Next o_ChildWrapper
        End If

    End Sub

    Friend Property HasVCOEdits() As Boolean
        'Returns true if the VCO has been changed by Results Manager.
        'The Setter is a neat manual way of reinitialising the last tristate.
        Get
            If Me.b__HasVCOEdits = TriState.UseDefault Then
                ' The cache is filled by a dry run, which stops at the first difference. It is not
                ' refreshed after edits are applied; the setter resets it.
                Me.b__HasVCOEdits = f_BoolToTristate(PublishVCOEdits(False) > 0)
            End If
            Return f_TristateToBool(Me.b__HasVCOEdits)
        End Get
        Set(value As Boolean)
            Me.b__HasVCOEdits = f_BoolToTristate(value)
        End Set
    End Property

    ''' <summary>
    ''' The return value is only ever 0 or 1. In a dry run it returns 1 at the first difference
    ''' found. When applying, every property is checked and written to the topic. The progress
    ''' status is set in both modes.
    ''' </summary>
    Friend Function PublishVCOEdits(ByVal b_Apply As Boolean, _
                                    Optional ByVal m_TargetDoc As Document = Nothing) As Integer
        'Iff run with b_Apply set and a target document supplied, amends the target document using clsVCO values.
        'Iff run with b_Apply not set, returns whether there are edits without applying them.

        Dim o_VCOList As New List(Of clsVCOAsset)
        Dim o_GhostList As New List(Of clsVCOAsset)

        Dim b_HasEdits As Boolean

        Dim i_HasEdits As Integer = 0

        If Not o__VCO Is Nothing AndAlso Me.o__VCO.HasGhostVCO Then
            'We do not apply edits to VCOs for which a ghost does not exist in the target document.
            ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Sending, "", "")

            With Me.o__VCO
                Dim o_Topic As Topic = Nothing

                If b_Apply Then

                    ' A target topic is looked up only for local-map ghosts when a document is
                    ' supplied. Otherwise differences are still counted, but nothing is written.
                    If (Me.o__VCO.GhostVCO.SourceDocType = Commons.enumDocumentType.edt_LocalMap) _
                            AndAlso Not m_TargetDoc Is Nothing Then
                        'Need to get the equivalent Topic in the ghost VCO
                        Dim s_Guid As String = Convert.ToBase64String(Me.o__VCO.GhostVCO.VCOGuid.ToByteArray)
                        o_Topic = DirectCast(m_TargetDoc.Range(MmRange.mmRangeAllTopics).FindByGuid(s_Guid), Topic)
                    End If

                End If

                Dim i_CurrentHashCode As Integer

                'Summary
                If Integer.TryParse(.GhostVCO.Summary, i_CurrentHashCode) Then
                    ' The ghost stores the summary as the integer text of its hash code. If that
                    ' text does not parse, the summary counts as changed.
                    If .Summary.GetHashCode = i_CurrentHashCode Then GoTo NextProperty
                End If

                'Value of summary has changed, or initial value could not be recovered.

                'The ghost knows nothing about this write-target, so no need to halt

                i_HasEdits = 1

                If Not b_Apply Then
                    Return i_HasEdits
                End If

                If Not (o_Topic Is Nothing) Then

                    o_Topic.Text = .Summary

                End If
' This is the jump target when the summary is unchanged. Every later property is compared
' independently of the ones before it.
NextProperty:
                'PercentComplete as 0 to 100, with absent flags
                If (.PercentComplete <> .GhostVCO.PercentComplete) Then

                    'Value of percent complete has changed.

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not (o_Topic Is Nothing) Then
                        If .HasPercentComplete Then
                            ' An absent value is written as -1. A present value outside 0 to 100
                            ' is counted as an edit but leaves the topic's value unchanged.
                            If .PercentComplete >= 0 And .PercentComplete <= 100 Then
                                o_Topic.Task.Complete = .PercentComplete
                            End If
                        Else
                            o_Topic.Task.Complete = -1
                        End If
                    End If

                End If

                'PriorityRaw as 1 to 9, with absent flags
                If (.PriorityRaw <> .GhostVCO.PriorityRaw) Then

                    'Value of priority has changed.

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not (o_Topic Is Nothing) Then
                        If .HasPriorityRaw Then
                            If .PriorityRaw >= 1 And .PriorityRaw <= 9 Then
                                ' The raw value is cast directly to MmTaskPriority, so only values
                                ' 1 to 9 are passed.
                                o_Topic.Task.Priority = CType((.PriorityRaw), MmTaskPriority)
                            End If
                        Else
                            o_Topic.Task.Priority = MmTaskPriority.mmTaskPriorityNone
                        End If
                    End If

                End If

                'Committed status as true, false or indeterminate (absent)
                If Not (.HasCommittedRaw = .GhostVCO.HasCommittedRaw) _
                        Or Not (.CommittedRaw = .GhostVCO.CommittedRaw) Then

                    'Value of committed status has changed.

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not o_Topic Is Nothing Then
                        Dim e_CommittedIcon As Mindjet.MindManager.Interop.MmStockIcon
                        e_CommittedIcon = f_StockIconURNtoCode(My.Resources.T_IconCommittedSig)
                        Dim e_SomedayIcon As Mindjet.MindManager.Interop.MmStockIcon
                        e_SomedayIcon = f_StockIconURNtoCode(My.Resources.T_IconSomedaySig)

                        ' No committed flag removes whichever icon matches the ghost's old state.
                        ' Committed swaps the someday icon for the committed icon, and uncommitted
                        ' does the reverse. The explicit states never leave both icons on the
                        ' topic.
                        If Not .HasCommittedRaw Then
                            'Someday
                            If .GhostVCO.CommittedRaw Then
                                If o_Topic.Icons.HasStockIcon(e_CommittedIcon) Then
                                    o_Topic.Icons.RemoveStockIcon(e_CommittedIcon)
                                End If
                            ElseIf .GhostVCO.HasCommittedRaw Then
                                If o_Topic.Icons.HasStockIcon(e_SomedayIcon) Then
                                    o_Topic.Icons.RemoveStockIcon(e_SomedayIcon)
                                End If
                            End If
                        ElseIf .CommittedRaw Then
                            'Explicitly committed
                            If o_Topic.Icons.HasStockIcon(e_SomedayIcon) Then
                                o_Topic.Icons.RemoveStockIcon(e_SomedayIcon)
                            End If
                            If Not o_Topic.Icons.HasStockIcon(e_CommittedIcon) Then
                                o_Topic.Icons.AddStockIcon(e_CommittedIcon)
                            End If
                        Else
                            'Explicitly uncommitted - Someday
                            If o_Topic.Icons.HasStockIcon(e_CommittedIcon) Then
                                o_Topic.Icons.RemoveStockIcon(e_CommittedIcon)
                            End If
                            If Not o_Topic.Icons.HasStockIcon(e_SomedayIcon) Then
                                o_Topic.Icons.AddStockIcon(e_SomedayIcon)
                            End If
                        End If
                    End If

                End If

                'Deadline status as true or false
                If (.Deadline <> .GhostVCO.Deadline) Then

                    'Value of deadline flag has changed.

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not (o_Topic Is Nothing) Then
                        'Stock icon
                        Dim e_DeadlineIcon As Mindjet.MindManager.Interop.MmStockIcon = f_StockIconURNtoCode(My.Resources.T_IconDeadlineSig)
                        If .Deadline Then
                            If Not o_Topic.Icons.HasStockIcon(e_DeadlineIcon) Then
                                o_Topic.Icons.AddStockIcon(e_DeadlineIcon)
                            End If
                        Else
                            If o_Topic.Icons.HasStockIcon(e_DeadlineIcon) Then
                                o_Topic.Icons.RemoveStockIcon(e_DeadlineIcon)
                            End If
                        End If
                    End If

                End If

                'VCO type 
                If (.VCOType <> .GhostVCO.VCOType) Then

                    'Value of VCO type has changed. Project-level icon iff VCOGuid = ProjectGuid
                    'This means that, in previous docs, Note-level projects with the project icon, will be unassigned on synch.
                    'Synching from these earlier docs will replace the project icon if the type happens to be Note- or top-level.
                    'Fix it only when the owner next updates the earlier doc. 

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not (o_Topic Is Nothing) Then
                        ' The project and subproject custom icons are kept mutually exclusive. A
                        ' failed add is swallowed and leaves the icon missing.
                        If .VCOType = clsVCO.enumVCOType.vct_Project Then
                            'Shift icon from VCO defined as subproject to VCO defined as project
                            If o_Topic.Icons.HasCustomIcon(My.Resources.T_IconSubprojectSig) Then
                                o_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconSubprojectSig)
                            End If
                            If Not (o_Topic.Icons.HasCustomIcon(My.Resources.T_IconProjectSig)) Then
                                'Add the project icon only if it is missing.
                                'Use a Try-Catch again because it isn't clear that this applies.
                                Try
                                    o_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconProjectSig)
                                Catch ex As Exception
                                    'No change
                                End Try

                            End If

                        ElseIf .VCOType = clsVCO.enumVCOType.vct_Subproject Then

                            'One or the other or neither, but never both.
                            If o_Topic.Icons.HasCustomIcon(My.Resources.T_IconProjectSig) Then
                                o_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconProjectSig)
                            End If
                            If Not (o_Topic.Icons.HasCustomIcon(My.Resources.T_IconSubprojectSig)) Then
                                'Add the subproject icon only if it is missing.
                                'Use a Try-Catch again because it isn't clear that this applies.
                                Try
                                    o_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconSubprojectSig)
                                Catch ex As Exception
                                    'No change
                                End Try
                            End If

                        Else
                            If o_Topic.Icons.HasCustomIcon(My.Resources.T_IconSubprojectSig) Then
                                o_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconSubprojectSig)
                            End If
                            If o_Topic.Icons.HasCustomIcon(My.Resources.T_IconProjectSig) Then
                                o_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconProjectSig)
                            End If

                        End If
                    End If

                End If

                'DTStartRaw properly handles empty values and changes in state between set and initial
                If Date.Compare(.DTStartRaw, .GhostVCO.DTStartRaw) <> 0 Then

                    'Value has changed.

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not (o_Topic Is Nothing) Then
                        If .HasDTStartRaw Then
                            f_WriteTopicStartDate(o_Topic, .DTStartRaw)
                        Else
                            ' An absent start date is written as 1 January 1900 rather than being
                            ' left unchanged.
                            f_WriteTopicStartDate(o_Topic, New Date(1900, 1, 1))
                        End If

                    End If

                End If

                'DTEndRaw properly handles empty values and changes in state between set and initial
                If Date.Compare(.DTEndRaw, .GhostVCO.DTEndRaw) <> 0 Then

                    'Value has changed.

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not (o_Topic Is Nothing) Then
                        If .HasDTEndRaw Then
                            o_Topic.Task.DueDate = .DTEndRaw
                        Else
                            ' An absent due date is written as 1 January 1900, the same as the
                            ' start date.
                            o_Topic.Task.DueDate = New Date(1900, 1, 1)
                        End If

                    End If

                End If

                'Recurring task information
                If .RTPeriod <> .GhostVCO.RTPeriod _
                        Or .RTInterval <> .GhostVCO.RTInterval Then

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    If Not (o_Topic Is Nothing) Then
                        f_WriteRecurringTaskInfo(o_Topic, .RTPeriod, .RTInterval)
                    End If

                End If

                'Contacts. I could do all this quickly by string-comparing the outcome of each writing exercise... but this is likely to be the best way.
                'Actually, it is by far the simplest, because writing the resources automatically creates the resources (not so for labels or custom icons from icon file.)

                b_HasEdits = False

                .VCOAssets.GetList(o_VCOList, clsAsset.enumRole.asr_None, TriState.True, clsAsset.enumType.ast_Contact, clsAsset.enumFormat.asf_None, TriState.UseDefault)
                .GhostVCO.VCOAssets.GetList(o_GhostList, clsAsset.enumRole.asr_None, TriState.True, clsAsset.enumType.ast_Contact, clsAsset.enumFormat.asf_None, TriState.UseDefault)

                ' With equal counts, every VCO contact must be found in the ghost with the same
                ' role. Any difference causes all resources to be rewritten at once.
                If o_VCOList.Count <> o_GhostList.Count Then
                    b_HasEdits = True
                ElseIf o_VCOList.Count > 0 Then
                    For Each o_VCOAsset As clsVCOAsset In o_VCOList
                        If .GhostVCO.VCOAssets.HasItem(o_VCOAsset.ID) Then
                            If o_VCOAsset.Role = .GhostVCO.VCOAssets.GetItem(o_VCOAsset.ID).Role Then
                                'o_VCOAsset is equivalent in the ghost VCO
                            Else
                                b_HasEdits = True
                                Exit For
                            End If
                        Else
                            b_HasEdits = True
                            Exit For
                        End If
                    Next o_VCOAsset
                End If

                If b_HasEdits Then

                    'The ghosts knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    Else
                        If Not (o_Topic Is Nothing) _
                                AndAlso Not (.SourceDoc Is Nothing) _
                                AndAlso Not (.SourceDoc.Assets Is Nothing) Then

                            ' Resources are rewritten as a whole rather than item by item.
                            ConnectFunctions.o_E.WriteResources(o_Topic, Me.o__VCO, TriState.True, .SourceDoc.Assets)

                        End If
                    End If

                End If

                'Tags
                b_HasEdits = False

                .VCOAssets.GetList(o_VCOList, clsAsset.enumRole.asr_None, TriState.True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_None, TriState.UseDefault)
                .GhostVCO.VCOAssets.GetList(o_GhostList, clsAsset.enumRole.asr_None, TriState.True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_None, TriState.UseDefault)

                If o_VCOList.Count <> o_GhostList.Count Then
                    b_HasEdits = True
                ElseIf o_VCOList.Count > 0 Then
                    For Each o_VCOAsset As clsVCOAsset In o_VCOList
                        If .GhostVCO.VCOAssets.HasItem(o_VCOAsset.ID) Then
                            If o_VCOAsset.Role = .GhostVCO.VCOAssets.GetItem(o_VCOAsset.ID).Role Then
                                'o_VCOAsset is equivalent in the ghost VCO
                            Else
                                b_HasEdits = True
                                Exit For
                            End If
                        Else
                            b_HasEdits = True
                            Exit For
                        End If
                    Next o_VCOAsset
                End If

                If b_HasEdits Then

                    'The ghost knows nothing about this write-target, so no need to halt

                    i_HasEdits = 1

                    If Not b_Apply Then
                        Return i_HasEdits
                    End If

                    Dim s_Label As String

                    If Not (o_Topic Is Nothing) Then

                        If Not (.SourceDoc Is Nothing) _
                                AndAlso Not (.SourceDoc.Assets Is Nothing) Then


                            ' Tags the ghost has but the VCO lacks, or whose role changed, are
                            ' removed first. New or role-changed VCO tags are then added in the
                            ' next loop. A tag whose role changed therefore passes through both
                            ' loops and ends up present.
                            If o_GhostList.Count > 0 Then

                                For Each o_GhostAsset As clsVCOAsset In o_GhostList
                                    b_HasEdits = False
                                    If .SourceDoc.Assets.HasAsset(o_GhostAsset.ID) Then
                                        If .SourceDoc.Assets.Item(o_GhostAsset.ID).Type = clsAsset.enumType.ast_Tag Then
                                            If Not .VCOAssets.HasItem(o_GhostAsset.ID) Then
                                                b_HasEdits = True
                                            Else
                                                b_HasEdits = Not (o_GhostAsset.Role = .VCOAssets.GetItem(o_GhostAsset.ID).Role)
                                            End If
                                        End If
                                    End If
                                    If b_HasEdits Then
                                        'All 4 tag-sourced formats, all format names need to be tested
                                        Select Case .SourceDoc.Assets.Item(o_GhostAsset.ID).Format
                                            Case clsAsset.enumFormat.asf_MindManagerCustomIcon
                                                If Not (.SourceDoc.Assets.Item(o_GhostAsset.ID).Value.Trim.Length <= 0) _
                                                        AndAlso o_Topic.Icons.ContainsCustomIcon(.SourceDoc.Assets.Item(o_GhostAsset.ID).Value) Then
                                                    'Icon name is still present in the custom icons of the topic.
                                                    o_Topic.Icons.RemoveCustomIcon(.SourceDoc.Assets.Item(o_GhostAsset.ID).Value)
                                                End If
                                            Case clsAsset.enumFormat.asf_MindManagerStockIcon
                                                If Not (.SourceDoc.Assets.Item(o_GhostAsset.ID).Value.Trim.Length <= 0) _
                                                        AndAlso o_Topic.Icons.ContainsStockIcon(f_StockIconURNtoCode(.SourceDoc.Assets.Item(o_GhostAsset.ID).Value)) Then
                                                    'o_GhostAsset.Value encapsulates both IconURN and StockIconCode
                                                    'Icon code is still present in the stock icons of the topic.
                                                    o_Topic.Icons.RemoveStockIcon(f_StockIconURNtoCode(.SourceDoc.Assets.Item(o_GhostAsset.ID).Value))
                                                End If
                                            Case clsAsset.enumFormat.asf_MindManagerTextLabel
                                                s_Label = .SourceDoc.Assets.Item(o_GhostAsset.ID).Value.Trim
                                                If Not (s_Label.Length <= 0) Then
                                                    p_SetInheritBlocked(s_Label, o_GhostAsset.Role)
                                                    If o_Topic.TextLabels.ContainsTextLabel(s_Label) Then
                                                        o_Topic.TextLabels.RemoveTextLabel(s_Label)
                                                    End If
                                                End If
                                            Case clsAsset.enumFormat.asf_MindManagerFontColour
                                                ' A removed colour tag resets the colour to
                                                ' automatic, whatever the topic's current colour is.
                                                o_Topic.TextColor.SetAutomatic()
                                            Case clsAsset.enumFormat.asf_MindManagerFillColour
                                                o_Topic.FillColor.SetAutomatic()
                                        End Select
                                    End If
                                Next o_GhostAsset


                            End If

                            If o_VCOList.Count > 0 Then

                                For Each o_VCOAsset As clsVCOAsset In o_VCOList
                                    b_HasEdits = False
                                    If .SourceDoc.Assets.HasAsset(o_VCOAsset.ID) Then
                                        If .SourceDoc.Assets.Item(o_VCOAsset.ID).Type = clsAsset.enumType.ast_Tag Then
                                            If Not .GhostVCO.VCOAssets.HasItem(o_VCOAsset.ID) Then
                                                b_HasEdits = True
                                            Else
                                                b_HasEdits = Not (o_VCOAsset.Role = .GhostVCO.VCOAssets.GetItem(o_VCOAsset.ID).Role)
                                            End If
                                        End If
                                    End If

                                    If b_HasEdits Then
                                        'All 4 tag-sourced formats, all format names need to be tested
                                        Select Case .SourceDoc.Assets.Item(o_VCOAsset.ID).Format
                                            Case clsAsset.enumFormat.asf_MindManagerCustomIcon
                                                If Not (.SourceDoc.Assets.Item(o_VCOAsset.ID).Value.Trim.Length <= 0) _
                                                        AndAlso Not (o_Topic.Icons.ContainsCustomIcon(.SourceDoc.Assets.Item(o_VCOAsset.ID).Value)) Then
                                                    'Icon name is present in the custom icons file of the source VCO, but not of the target topic
                                                    Try
                                                        o_Topic.Icons.AddCustomIconFromMap(.SourceDoc.Assets.Item(o_VCOAsset.ID).Value)
                                                    Catch ex As Exception
                                                        'No change
                                                    End Try
                                                End If

                                            Case clsAsset.enumFormat.asf_MindManagerStockIcon
                                                'Icon code is present in the stock icons file of the source VCO, but not of the target topic
                                                If Not (.SourceDoc.Assets.Item(o_VCOAsset.ID).Value.Trim.Length <= 0) _
                                                        AndAlso Not (o_Topic.Icons.ContainsStockIcon(f_StockIconURNtoCode(.SourceDoc.Assets.Item(o_VCOAsset.ID).Value))) Then
                                                    'o_VCOAsset.Value encapsulates both IconURN and StockIconCode
                                                    o_Topic.Icons.AddStockIcon(f_StockIconURNtoCode(.SourceDoc.Assets.Item(o_VCOAsset.ID).Value))
                                                End If

                                            Case clsAsset.enumFormat.asf_MindManagerTextLabel
                                                s_Label = .SourceDoc.Assets.Item(o_VCOAsset.ID).Value.Trim
                                                If Not (s_Label.Length <= 0) Then
                                                    p_SetInheritBlocked(s_Label, o_VCOAsset.Role)
                                                    If Not (o_Topic.TextLabels.ContainsTextLabel(s_Label)) Then
                                                        o_Topic.TextLabels.AddTextLabel(s_Label)
                                                    End If
                                                End If

                                            Case clsAsset.enumFormat.asf_MindManagerFontColour
                                                ' The colour value is parsed as hex, using
                                                ' i_CurrentHashCode as scratch space. For example,
                                                ' "FF0000" gives 16711680. Text that does not parse
                                                ' leaves the colour unchanged.
                                                If Integer.TryParse(.SourceDoc.Assets.Item(o_VCOAsset.ID).Value, Globalization.NumberStyles.HexNumber, Nothing, i_CurrentHashCode) Then
                                                    o_Topic.TextColor.Value = i_CurrentHashCode
                                                End If

                                            Case clsAsset.enumFormat.asf_MindManagerFillColour
                                                If Integer.TryParse(.SourceDoc.Assets.Item(o_VCOAsset.ID).Value, Globalization.NumberStyles.HexNumber, Nothing, i_CurrentHashCode) Then
                                                    o_Topic.FillColor.Value = i_CurrentHashCode
                                                End If

                                        End Select
                                    End If
                                Next o_VCOAsset


                            End If

                        End If
                    End If
                End If

            End With

        End If

        Return i_HasEdits

    End Function

    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder, _
                    ByVal o_Wrappers As clsVCOWrappers, _
                    ByVal s_Header As String)

        Dim s_dataRow As String = ""
        Dim s_ColumnRow As String = ""

        Dim a_DataArray(-1) As String

        'Find out the number of columns in enumDVN
        Dim i_EnumUBound As Integer = [Enum].GetValues(GetType(enumDVN)).Length - 1 'ZERO indexing.

        'First column always blank here: the parameter-renderer for the dataview.
        s_ColumnRow &= "<tr>"
        ' Column 0 appears only in the header row, which spans the other columns.
        For i_EnumIndex As Integer = enumDVN.Type To i_EnumUBound
            'Anything bound to the first ordinal position will render the whole row.
            s_ColumnRow &= "<td valign=""top"">" & "{" & i_EnumIndex.ToString & "}" & "</td>"
        Next i_EnumIndex
        s_ColumnRow &= "</tr>"

        ' With nine enumDVN values the span is 8 columns.
        s_dataRow = "<tr><td colspan=" & i_EnumUBound.ToString & ">{" & CInt(enumDVN.Header).ToString & "}</td></tr>" & vbCrLf & s_ColumnRow

        ReDim a_DataArray(i_EnumUBound)
        If s_Header.Length > 0 Then
            a_DataArray(enumDVN.Header) = String.Format("<b>{0}</b>", s_Header)
            ' These indices must match the enumDVN order.
            a_DataArray(enumDVN.Type) = String.Format("<b>{0}</b>", "Type")
            a_DataArray(enumDVN.IsBlocked) = String.Format("<b>{0}</b>", "Blocked")
            a_DataArray(enumDVN.IsExcluded) = String.Format("<b>{0}</b>", "Excluded")
            a_DataArray(enumDVN.IsViable) = String.Format("<b>{0}</b>", "IsViable")
            a_DataArray(enumDVN.Name) = String.Format("<b>{0}</b>", "VCO Name")
            a_DataArray(enumDVN.Guid) = String.Format("<b>{0}</b>", "VCO Guid")
            a_DataArray(enumDVN.Parent) = String.Format("<b>{0}</b>", "Parent Wrapper")
            a_DataArray(enumDVN.Children) = String.Format("<b>{0}</b>", "Child Wrappers")
            sb_Dump.AppendLine(String.Format(s_dataRow, a_DataArray))
        End If

        'Initialisation
        For i_EnumIndex As Integer = 0 To i_EnumUBound
            ' A non-breaking space keeps empty cells visible.
            a_DataArray(i_EnumIndex) = "&nbsp;"
        Next i_EnumIndex

        a_DataArray(enumDVN.Type) = String.Format("{0}", Me.WrapperType.ToString)
        a_DataArray(enumDVN.IsBlocked) = String.Format("{0}", Me.IsBlocked.ToString)
        a_DataArray(enumDVN.IsExcluded) = String.Format("{0}", Me.IsExcluded.ToString)
        a_DataArray(enumDVN.IsViable) = String.Format("{0}", Me.IsViable.ToString)

        Select Case Me.WrapperType
            Case enumVCOWrapperType.cwt_Topic
                a_DataArray(enumDVN.Name) = String.Format("{0}", Me.VCO.Summary)
                ' This link points to the anchor written in the parent's Guid cell.
                If Me.HasParentWrapper Then a_DataArray(enumDVN.Parent) = String.Format("<a href=""#{0}"">{0}</a> ({1})", f_ShortenGuid(Me.ParentWrapper.VCO.VCOGuid), Me.ParentWrapper.VCO.Summary)
                a_DataArray(enumDVN.Children) = "<ul>"
                If Me.HasChildWrappers Then
                    For Each o_ChildWrapper As clsVCOWrapper In Me.ChildWrappers
                        a_DataArray(enumDVN.Children) &= String.Format("<li><a href=""#{0}"">{0}</a> ({1})</li>" & vbCrLf, f_ShortenGuid(o_ChildWrapper.VCO.VCOGuid), o_ChildWrapper.VCO.Summary)
                    Next o_ChildWrapper
                End If
                a_DataArray(enumDVN.Children) &= "</ul>"
                a_DataArray(enumDVN.Guid) = String.Format("<a name=""{0}""></a>{0}", f_ShortenGuid(Me.VCO.VCOGuid))
            Case enumVCOWrapperType.cwt_Relationship
                If Not (Me.ConnectionGuid(0) = Guid.Empty) Then
                    ' A non-empty end guid is looked up in o_Wrappers, so it must be present
                    ' there.
                    a_DataArray(enumDVN.Parent) = String.Format("0: <a href=""#{0}"">{0}</a> ({1})", f_ShortenGuid(o_Wrappers.Item(Me.ConnectionGuid(0)).VCO.VCOGuid), o_Wrappers.Item(Me.ConnectionGuid(0)).VCO.Summary)
                End If
                If Not (Me.ConnectionGuid(1) = Guid.Empty) Then
                    a_DataArray(enumDVN.Children) = String.Format("1: <a href=""#{0}"">{0}</a> ({1})", f_ShortenGuid(o_Wrappers.Item(Me.ConnectionGuid(1)).VCO.VCOGuid), o_Wrappers.Item(Me.ConnectionGuid(1)).VCO.Summary)
                End If
        End Select

        ' Only the column row is formatted here, so element 0 is not used.
        sb_Dump.AppendLine(String.Format(s_ColumnRow, a_DataArray))

    End Sub

#End Region

End Class
