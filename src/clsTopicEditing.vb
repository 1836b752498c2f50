Imports MindjetMindManager = Mindjet.MindManager.Interop

''' <summary>
''' Each marker is handled either as a stock icon code cached in a field or as a custom icon keyed
''' by its resource string. Read methods reduce the selection to one value for a checkbox, and Write
''' methods apply one value to every selected topic.
''' </summary>
Friend Class clsTopicEditing

#Region "Declarations..."

    'These variables are used to cache the stock icons that are used to represent
    ' Blocking, Project, Subproject, Committed, Someday/Maybe, and Deadline states.
    Private e__BlockingIcon As MindjetMindManager.MmStockIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown
    Private e__ProjectIcon As MindjetMindManager.MmStockIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown
    Private e__SubprojectIcon As MindjetMindManager.MmStockIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown
    Private e__CommittedIcon As MindjetMindManager.MmStockIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown
    Private e__SomedayMaybeIcon As MindjetMindManager.MmStockIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown
    Private e__DeadlineIcon As MindjetMindManager.MmStockIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown

#End Region

#Region "Constructor and Destructor..."

    ''' <summary>
    ''' Each resource string beginning with "urn:mindjet:" is converted once to a stock icon code.
    ''' Strings without that prefix leave the field at mmStockIconUnknown, which the Read and Write
    ''' methods take as "use the string as a custom icon key".
    ''' </summary>
    Friend Sub New()

        'This sub is called when the associated map is opened and its icons are enumerated
        ' and cached.  We need to get the stock icon enums that correspond to each of the
        ' customs icons by parsing the respective resource strings.  Then later, we can use
        ' those stock icons when they are found in the user's topics to quickly determine if
        ' the associated property is set (antecedent existence).  Stock icon enums are a
        ' extremely fast to check than custom icons and allow the user's topics to be scanned
        ' and VCO data imported much more quickly. 

        If My.Resources.T_IconBlockingSig.StartsWith("urn:mindjet:") Then
            ' Conversion happens only here, so changing a resource string at run time does not
            ' change which branch the other methods take.
            e__BlockingIcon = f_StockIconURNtoCode(My.Resources.T_IconBlockingSig)
        End If

        If My.Resources.T_IconProjectSig.StartsWith("urn:mindjet:") Then
            e__ProjectIcon = f_StockIconURNtoCode(My.Resources.T_IconProjectSig)
        End If

        If My.Resources.T_IconSubprojectSig.StartsWith("urn:mindjet:") Then
            e__SubprojectIcon = f_StockIconURNtoCode(My.Resources.T_IconSubprojectSig)
        End If

        If My.Resources.T_IconCommittedSig.StartsWith("urn:mindjet:") Then
            e__CommittedIcon = f_StockIconURNtoCode(My.Resources.T_IconCommittedSig)
        End If

        If My.Resources.T_IconSomedaySig.StartsWith("urn:mindjet:") Then
            e__SomedayMaybeIcon = f_StockIconURNtoCode(My.Resources.T_IconSomedaySig)
        End If

        If My.Resources.T_IconDeadlineSig.StartsWith("urn:mindjet:") Then
            e__DeadlineIcon = f_StockIconURNtoCode(My.Resources.T_IconDeadlineSig)
        End If

    End Sub

    Friend Sub Destroy()

        'This routine is performed when the associated map is closed

    End Sub

#End Region

#Region "Interface Methods - Blocking"

    ''' <summary>
    ''' The list must not be Nothing. Outputs are overwritten, so prior values passed in are
    ''' ignored.
    ''' </summary>
    Friend Sub ReadBlocking(ByRef m_SelectedTopics As List(Of MindjetMindManager.Topic),
            ByRef b_HasBlocking As Boolean, ByRef b_CanEditBlocking As Boolean,
            ByRef i_AggBlocking As Integer)

        'This routine determines whether or not all of the selected topics
        ' have the blocking marker.  The flags determines whether or not
        ' the property has already been set or not for any of the selected
        ' topics; if not, then it will be set according to the value of the
        ' first selected topic.

        'Checking the flag, as we go through the loop for each subsequent
        ' topic we set its flag to the value of the property.  If we find
        ' a topic for which its flag is already set, but its value is
        ' different, then we know that the check box should be displayed
        ' as an indeterminate state.

        'Default the return values; note that b_CanEditBlocking is always 
        ' set to TRUE by this method since not all maps has resource markers
        b_HasBlocking = False
        b_CanEditBlocking = False
        i_AggBlocking = 0

        ' The list must not be Nothing, because .Count is read before any Try. For an empty list,
        ' all three outputs keep their defaults (False, False, 0).
        If m_SelectedTopics.Count <= 0 Then Exit Sub

        Dim i_TopBlocking As Integer

        ' b_CanEditBlocking becomes True only inside the loop. So it is True for any non-empty
        ' list, even when every topic throws.
        For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

            'Get the blocked status for this topic

            'Notice that we set this value to true regardless of if there are
            ' any resource markers in the map; this is because it is possible
            ' for a user to try to import figures from one map into another
            b_CanEditBlocking = True

            ' This is reset per topic so that a marker on a previous topic is not carried over. If
            ' a topic throws, it is skipped without touching the aggregate. If the first topic
            ' throws, the next one seeds the aggregate.
            i_TopBlocking = 0

            Try

                ' mmStockIconUnknown is the sentinel meaning the resource string is a custom icon
                ' key, not a stock icon. That happens when the constructor did not convert the
                ' string, or when the conversion yielded Unknown.
                If e__BlockingIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                    'The cached value is not a stock icon; therefore, it is assumed
                    ' that it is a custom icon database key also

                    If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconBlockingSig) Then
                        i_TopBlocking = 1
                    End If

                Else

                    'The cached value is a stock icon

                    If m_Topic.Icons.ContainsStockIcon(e__BlockingIcon) Then
                        i_TopBlocking = 1
                    End If

                End If

                ' The aggregate is 1 only when every scanned topic has the marker. For example,
                ' topics [1,1,0,1] give 1, 1, 0, and then 1 <> 0 keeps it at 0. So 0 means either
                ' "none" or "mixed", and callers cannot tell these apart from i_AggBlocking.
                If b_HasBlocking = False Then

                    'We don't yet have the aggregate value; therefore, set
                    ' it to this topic's value

                    i_AggBlocking = i_TopBlocking
                    b_HasBlocking = True

                ElseIf i_AggBlocking <> i_TopBlocking Then

                    'We have one value, but encountered another value
                    ' on a different topic

                    i_AggBlocking = 0

                End If

            Catch ex As Exception

            End Try

        Next m_Topic

    End Sub

    ''' <summary>
    ''' Adding is silently skipped when the map has no markers. Removing works regardless, so
    ''' writing False always takes effect while writing True may not.
    ''' </summary>
    Friend Sub WriteBlocking(ByVal o_Map As clsMap, ByRef m_SelectedTopics As List(Of MindjetMindManager.Topic), _
            ByVal b_Blocked As Boolean)

        'This routine sets the blocked property of the entered set of selected
        ' topics based on the entered value argument

        If m_SelectedTopics.Count <= 0 Then Exit Sub

        ' This single Try wraps the whole loop. An exception on one topic abandons the remaining
        ' topics and leaves earlier ones already changed. That includes a failing stock-icon add,
        ' or o_Map being Nothing when adding, since this method has no Nothing check.
        Try

            For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

                If b_Blocked = True Then

                    'Add the icon to the topic

                    If e__BlockingIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                        'The cached resource is not a stock icon; therefore, we assume
                        ' it is a custom icon database key also

                        If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconBlockingSig) = False Then

                            'The blocking icon does not already exist on the topic; therefore,
                            ' add it to the topic

                            If o_Map.HasMarkers() Then
                                ' Only custom-icon adds are guarded per call, so a failed custom
                                ' add skips this topic and does not end the loop.
                                Try
                                    m_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconBlockingSig, True)
                                Catch ex As Exception
                                End Try
                            End If

                        End If

                    Else

                        'The cached resource is a stock resource; therefore, we can
                        ' work with it

                        If m_Topic.Icons.ContainsStockIcon(e__BlockingIcon) = False Then

                            'The blocking icon does not already exist on the topic; therefore,
                            ' add it to the topic

                            If o_Map.HasMarkers() Then m_Topic.Icons.AddStockIcon(e__BlockingIcon, True)

                        End If

                    End If

                Else

                    'Remove the icon from the topic

                    If e__BlockingIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                        'The cached resource is not a stock icon; therefore, we assume
                        ' it is a custom icon database key also

                        If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconBlockingSig) Then
                            m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconBlockingSig)
                        End If

                    Else

                        'The cached resource is a stock resource; therefore, we can
                        ' work with it

                        If m_Topic.Icons.ContainsStockIcon(e__BlockingIcon) Then
                            m_Topic.Icons.RemoveStockIcon(e__BlockingIcon)
                        End If

                    End If

                End If

            Next m_Topic

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Interface Methods - VCO Type (Project/Subproject/Action/None)"

    ''' <summary>
    ''' This uses the same first-topic-seeds-the-aggregate scheme as ReadBlocking, but the result is
    ''' a type and not a flag. The list must not be Nothing.
    ''' </summary>
    Friend Sub ReadVCOType(ByRef m_SelectedTopics As List(Of MindjetMindManager.Topic), _
            ByRef b_HasVCOType As Boolean, ByRef b_CanEditVCOType As Boolean, _
            ByRef e_AggVCOType As clsVCO.enumVCOType)

        'This routine determines whether or not all of the selected topics
        ' have the project marker.  The flags determines whether or not
        ' the property has already been set or not for any of the selected
        ' topics; if not, then it will be set according to the value of the
        ' first selected topic.

        'Checking the flag, as we go through the loop for each subsequent
        ' topic we set its flag to the value of the property.  If we find
        ' a topic for which its flag is already set, but its value is
        ' different, then we know that the check box should be displayed
        ' as an indeterminate state.

        'Default the return values; note that b_CanEditVCOType is always 
        ' set to TRUE by this method since not all maps has resource markers
        b_HasVCOType = False
        b_CanEditVCOType = False
        ' vct_Journal means "no type found" for a topic. It is also the result for an empty list.
        ' vct_None is reserved for a mixed selection.
        e_AggVCOType = clsVCO.enumVCOType.vct_Journal

        If m_SelectedTopics.Count <= 0 Then Exit Sub

        Dim e_TopVCOType As clsVCO.enumVCOType

        For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

            'Get the VCO type (project/subproject/action/none) of this topic

            'Notice that we set this value to true regardless of if there are
            ' any resource markers in the map; this is because it is possible
            ' for a user to try to import figures from one map into another
            b_CanEditVCOType = True

            e_TopVCOType = clsVCO.enumVCOType.vct_Journal

            Try

                If e__ProjectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                    'The cached value is not a stock icon; therefore, it is assumed
                    ' that it is a custom icon database key also
                    If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconProjectSig) Then
                        e_TopVCOType = clsVCO.enumVCOType.vct_Project
                    End If

                Else

                    'The cached value is a stock icon
                    If m_Topic.Icons.ContainsStockIcon(e__ProjectIcon) Then
                        e_TopVCOType = clsVCO.enumVCOType.vct_Project
                    End If

                End If

                ' Precedence is project, then subproject, then action. A topic that carries both
                ' markers reads as project, so the write methods remove the other marker before
                ' adding one.
                If e_TopVCOType = clsVCO.enumVCOType.vct_Journal Then

                    If e__SubprojectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                        'The cached value is not a stock icon; therefore, it is assumed
                        ' that it is a custom icon database key also

                        If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSubprojectSig) Then
                            e_TopVCOType = clsVCO.enumVCOType.vct_Subproject
                        End If

                    Else

                        'The cached value is a stock icon

                        If m_Topic.Icons.ContainsStockIcon(e__SubprojectIcon) Then
                            e_TopVCOType = clsVCO.enumVCOType.vct_Subproject
                        End If

                    End If

                End If

                If e_TopVCOType = clsVCO.enumVCOType.vct_Journal Then

                    'Notice that this could be no due date, but in any event the TopicX API
                    ' class is still doing the appropriate thing
                    If m_Topic.Task.Complete >= 0 Then e_TopVCOType = clsVCO.enumVCOType.vct_Action

                End If

                If b_HasVCOType = False Then

                    'We don't yet have the aggregate value; therefore, set
                    ' it to this topic's value

                    e_AggVCOType = e_TopVCOType
                    b_HasVCOType = True

                ElseIf e_TopVCOType <> e_AggVCOType Then

                    'We have one value, but encountered another value
                    ' on a different topic; therefore, set the aggregate
                    ' value to none in which case there will be no boldfacing

                    e_AggVCOType = clsVCO.enumVCOType.vct_None
                    ' Unlike the other Read methods, a mismatch ends the scan at once. Later
                    ' topics are not examined, and vct_None stays as the result. b_CanEditVCOType
                    ' is already True at this point.
                    Exit Sub

                End If

            Catch ex As Exception
            End Try

        Next m_Topic

    End Sub

    ''' <summary>
    ''' Writing a type always sets Task.Complete as well as the markers, because ReadVCOType falls
    ''' back to Complete when neither marker is present.
    ''' </summary>
    Friend Sub WriteVCOType(ByVal o_Map As clsMap, ByRef m_SelectedTopics As List(Of MindjetMindManager.Topic), _
            ByVal e_ProjType As clsVCO.enumVCOType)

        'This routine sets the project marker property of the entered set
        ' of selected topics based on the entered value argument

        If o_Map Is Nothing Then Exit Sub
        If m_SelectedTopics.Count <= 0 Then Exit Sub

        Try

            For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

                'Add the icon to the topic
                Select Case e_ProjType

                    ' Both markers are removed so that only Task.Complete decides the type.
                    ' Complete -1 becomes 0 (any other value is kept), which makes ReadVCOType
                    ' report vct_Action because Complete >= 0.
                    Case clsVCO.enumVCOType.vct_Action

                        If e__SubprojectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSubprojectSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconSubprojectSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it


                            If m_Topic.Icons.ContainsStockIcon(e__SubprojectIcon) = True Then
                                m_Topic.Icons.RemoveStockIcon(e__SubprojectIcon)
                            End If

                        End If

                        If e__ProjectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconProjectSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconProjectSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__ProjectIcon) = True Then
                                m_Topic.Icons.RemoveStockIcon(e__ProjectIcon)
                            End If

                        End If

                        'Remove the check mark if there is one
                        If m_Topic.Task.Complete = -1 Then m_Topic.Task.Complete = 0

                    ' Subproject is removed before project is added. If the map has no markers, no
                    ' project icon is added but Complete still goes from -1 to 0. ReadVCOType then
                    ' reads this topic back as vct_Action, not vct_Project. The same holds for the
                    ' subproject case below.
                    Case clsVCO.enumVCOType.vct_Project

                        If e__SubprojectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSubprojectSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconSubprojectSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__SubprojectIcon) Then
                                m_Topic.Icons.RemoveStockIcon(e__SubprojectIcon)
                            End If

                        End If

                        If e__ProjectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconProjectSig) = False Then
                                If o_Map.HasMarkers() Then
                                    Try
                                        m_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconProjectSig, True)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__ProjectIcon) = False Then
                                If o_Map.HasMarkers() Then
                                    m_Topic.Icons.AddStockIcon(e__ProjectIcon, True)
                                End If
                            End If

                        End If

                        'Remove the check mark if there is one
                        If m_Topic.Task.Complete = -1 Then m_Topic.Task.Complete = 0

                    Case clsVCO.enumVCOType.vct_Subproject

                        If e__ProjectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconProjectSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconProjectSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__ProjectIcon) Then
                                m_Topic.Icons.RemoveStockIcon(e__ProjectIcon)
                            End If

                        End If

                        If e__SubprojectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSubprojectSig) = False Then
                                If o_Map.HasMarkers() Then
                                    Try
                                        m_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconSubprojectSig, True)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__SubprojectIcon) = False Then
                                If o_Map.HasMarkers() Then
                                    m_Topic.Icons.AddStockIcon(e__SubprojectIcon, True)
                                End If
                            End If

                        End If

                        'Remove the complete checkmark since no longer an action
                        If m_Topic.Task.Complete = -1 Then m_Topic.Task.Complete = 0


                    ' Any other type, including vct_Journal and vct_None, strips both markers and
                    ' forces Complete to -1. Because Complete is not >= 0, ReadVCOType reads the
                    ' topic back as vct_Journal.
                    Case Else

                        'Remove the subproject and project icons from the
                        ' map and remove the complete checkmark

                        If e__SubprojectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSubprojectSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconSubprojectSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__SubprojectIcon) Then
                                m_Topic.Icons.RemoveStockIcon(e__SubprojectIcon)
                            End If

                        End If

                        If e__ProjectIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconProjectSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconProjectSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it


                            If m_Topic.Icons.ContainsStockIcon(e__ProjectIcon) Then
                                m_Topic.Icons.RemoveStockIcon(e__ProjectIcon)
                            End If

                        End If

                        'Remove the check mark if there is one
                        m_Topic.Task.Complete = -1

                End Select

            Next m_Topic

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Interface Methods - Committed"

    ''' <summary>
    ''' The result is a three-state value because the Committed and Someday icons together encode
    ''' True, False or neither.
    ''' </summary>
    Friend Sub ReadCommitted(ByRef m_SelectedTopics As List(Of MindjetMindManager.Topic), _
            ByRef b_HasCommitted As Boolean, ByRef b_CanEditCommitted As Boolean, _
            ByRef b_AggCommitted As Microsoft.VisualBasic.TriState)

        'This routine determines whether or not all of the selected topics
        ' have the committed marker.  The flags determines whether or not
        ' the property has already been set or not for any of the selected
        ' topics; if not, then it will be set according to the value of the
        ' first selected topic.

        'Checking the flag, as we go through the loop for each subsequent
        ' topic we set its flag to the value of the property.  If we find
        ' a topic for which its flag is already set, but its value is
        ' different, then we know that the check box should be displayed
        ' as an indeterminate state.

        'Default the return values; note that b_CanEditCommitted is always 
        ' set to TRUE by this method since not all maps has resource markers
        b_HasCommitted = False
        b_CanEditCommitted = False
        b_AggCommitted = Microsoft.VisualBasic.TriState.UseDefault

        If m_SelectedTopics.Count <= 0 Then Exit Sub

        Dim b_TopCommitted As Microsoft.VisualBasic.TriState

        For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

            'Get the committed status for this topic

            'Notice that we set this value to true regardless of if there are
            ' any resource markers in the map; this is because it is possible
            ' for a user to try to import figures from one map into another
            b_CanEditCommitted = True

            b_TopCommitted = Microsoft.VisualBasic.TriState.UseDefault

            Try

                If e__CommittedIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                    'The cached value is not a stock icon; therefore, it is assumed
                    ' that it is a custom icon database key also
                    If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconCommittedSig) Then
                        b_TopCommitted = Microsoft.VisualBasic.TriState.True
                    End If

                Else

                    'The cached value is a stock icon
                    If m_Topic.Icons.ContainsStockIcon(e__CommittedIcon) Then
                        b_TopCommitted = Microsoft.VisualBasic.TriState.True
                    End If

                End If

                ' Committed is checked first, so a topic with both icons reads as True. The result
                ' is True for a Committed icon, False for a Someday icon only, and UseDefault for
                ' neither.
                If b_TopCommitted = Microsoft.VisualBasic.TriState.UseDefault Then

                    'The Committed checkbox takes on three distinct states which is driven by the
                    ' various different combinations of the Committed and Someday/Maybe icons.
                    ' If both the Committed and Someday/Maybe Icons are present then we are unable
                    ' to guarantee the value of the First Commitment Date. If neither of the 
                    ' Committed or Someday/Maybe Icons are present, then we describe the state
                    ' as indeterminate.  The whole idea is to be sure that if the Someday/Maybe
                    ' icon is left on the task then it will always show properly on the Waiting
                    ' For or Someday/Maybe lists.

                    If e__SomedayMaybeIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                        'The cached value is not a stock icon; therefore, it is assumed
                        ' that it is a custom icon database key also
                        If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSomedaySig) Then
                            b_TopCommitted = Microsoft.VisualBasic.TriState.False
                        End If

                    Else

                        'The cached value is a stock icon
                        If m_Topic.Icons.ContainsStockIcon(e__SomedayMaybeIcon) Then
                            b_TopCommitted = Microsoft.VisualBasic.TriState.False
                        End If

                    End If

                End If

                ' After a mismatch the aggregate is UseDefault. A later topic with no icons then
                ' matches it, and any other value leaves it at UseDefault. UseDefault therefore
                ' means "mixed" or "no icons"; the empty-list result is also UseDefault.
                If b_HasCommitted = False Then

                    'We don't yet have the aggregate value; therefore, set
                    ' it to this topic's value

                    b_AggCommitted = b_TopCommitted
                    b_HasCommitted = True

                ElseIf b_TopCommitted <> b_AggCommitted Then

                    'We have one value, but encountered another value
                    ' on a different topic; therefore, set the aggregate
                    ' value to indeterminate

                    b_AggCommitted = Microsoft.VisualBasic.TriState.UseDefault

                End If

            Catch ex As Exception
            End Try

        Next m_Topic

    End Sub

    ''' <summary>
    ''' o_Map Nothing or an empty list is a no-op. The outer Try means the first stock-icon failure
    ''' stops processing of the remaining topics.
    ''' </summary>
    Friend Sub WriteCommitted(ByVal o_Map As clsMap, ByRef m_SelectedTopics As List(Of MindjetMindManager.Topic), _
            ByVal b_Committed As Microsoft.VisualBasic.TriState)

        'This routine sets the committed marker property of the entered set
        ' of selected topics based on the entered value argument

        If o_Map Is Nothing Then Exit Sub
        If m_SelectedTopics.Count <= 0 Then Exit Sub

        Try

            For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

                'Add the icon to the topic
                Select Case b_Committed

                    ' The opposite icon is removed before adding, so the two icons stay mutually
                    ' exclusive on write. If the map has no markers, only the removal happens and
                    ' the topic reads back as UseDefault.
                    Case Microsoft.VisualBasic.TriState.True

                        'Remove the Someday/Maybe icon as appropriate

                        If e__SomedayMaybeIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSomedaySig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconSomedaySig)
                            End If

                        Else

                            'The cached resource is a stock icon; therefore, we can
                            ' work with it


                            If m_Topic.Icons.ContainsStockIcon(e__SomedayMaybeIcon) = True Then
                                m_Topic.Icons.RemoveStockIcon(e__SomedayMaybeIcon)
                            End If

                        End If

                        If e__CommittedIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconCommittedSig) = False Then
                                If o_Map.HasMarkers() Then
                                    Try
                                        m_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconCommittedSig, True)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__CommittedIcon) = False Then
                                If o_Map.HasMarkers() Then
                                    m_Topic.Icons.AddStockIcon(e__CommittedIcon, True)
                                End If
                            End If

                        End If

                    ' This mirrors the True case: Committed is removed, then Someday is added only
                    ' if the map has markers.
                    Case Microsoft.VisualBasic.TriState.False

                        'Remove the Committed icon if necessary

                        If e__CommittedIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconCommittedSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconCommittedSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__CommittedIcon) = True Then
                                m_Topic.Icons.RemoveStockIcon(e__CommittedIcon)
                            End If

                        End If

                        'Add the Someday/Maybe Icon visual cue

                        If e__SomedayMaybeIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSomedaySig) = False Then
                                If o_Map.HasMarkers() Then
                                    Try
                                        m_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconSomedaySig, True)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__SomedayMaybeIcon) = False Then
                                If o_Map.HasMarkers() Then
                                    m_Topic.Icons.AddStockIcon(e__SomedayMaybeIcon, True)
                                End If
                            End If

                        End If

                    ' UseDefault, or any other value, clears both icons. ReadCommitted then
                    ' returns UseDefault for this topic.
                    Case Else

                        'Remove both the Committed and Someday/Maybe Icons
                        ' to leave the Committed status indeterminate

                        If e__CommittedIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconCommittedSig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconCommittedSig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it


                            If m_Topic.Icons.ContainsStockIcon(e__CommittedIcon) = True Then
                                m_Topic.Icons.RemoveStockIcon(e__CommittedIcon)
                            End If

                        End If

                        If e__SomedayMaybeIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                            'The cached resource is not a stock icon; therefore, we assume
                            ' it is a custom icon database key also

                            If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconSomedaySig) = True Then
                                m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconSomedaySig)
                            End If

                        Else

                            'The cached resource is a stock resource; therefore, we can
                            ' work with it

                            If m_Topic.Icons.ContainsStockIcon(e__SomedayMaybeIcon) = True Then
                                m_Topic.Icons.RemoveStockIcon(e__SomedayMaybeIcon)
                            End If

                        End If

                End Select

            Next m_Topic

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Interface Methods - Deadline"

    ''' <summary>
    ''' This behaves exactly like ReadBlocking: the aggregate is 1 only if every scanned topic has
    ''' the deadline icon.
    ''' </summary>
    Friend Sub ReadDeadline(ByRef m_SelectedTopics As List(Of MindjetMindManager.Topic), _
            ByRef b_HasDeadline As Boolean, ByRef b_CanEditDeadline As Boolean, _
            ByRef i_AggDeadline As Integer)

        'This routine determines whether or not all of the selected topics
        ' have the deadline marker.  The flags determines whether or not
        ' the property has already been set or not for any of the selected
        ' topics; if not, then it will be set according to the value of the
        ' first selected topic.

        'Checking the flag, as we go through the loop for each subsequent
        ' topic we set its flag to the value of the property.  If we find
        ' a topic for which its flag is already set, but its value is
        ' different, then we know that the check box should be displayed
        ' as an indeterminate state.

        'Default the return values; note that b_CanEditDeadline is always 
        ' set to TRUE by this method since not all maps has resource markers
        b_HasDeadline = False
        b_CanEditDeadline = False
        i_AggDeadline = 0

        If m_SelectedTopics.Count <= 0 Then Exit Sub

        Dim i_TopDeadline As Integer

        For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

            'Get the deadline status for this topic

            'Notice that we set this value to true regardless of if there are
            ' any resource markers in the map; this is because it is possible
            ' for a user to try to import figures from one map into another
            b_CanEditDeadline = True

            i_TopDeadline = 0

            Try

                If e__DeadlineIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                    'The cached value is not a stock icon; therefore, it is assumed
                    ' that it is a custom icon database key also

                    If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconDeadlineSig) Then
                        i_TopDeadline = 1
                    End If

                Else

                    'The cached value is a stock icon

                    If m_Topic.Icons.ContainsStockIcon(e__DeadlineIcon) Then
                        i_TopDeadline = 1
                    End If

                End If

                If b_HasDeadline = False Then

                    'We don't yet have the aggregate value; therefore, set
                    ' it to this topic's value

                    i_AggDeadline = i_TopDeadline
                    b_HasDeadline = True

                ElseIf i_AggDeadline <> i_TopDeadline Then

                    'We have one value, but encountered another value
                    ' on a different topic

                    i_AggDeadline = 0

                End If

            Catch ex As Exception
            End Try

        Next m_Topic

    End Sub

    ''' <summary>
    ''' A Nothing map or an empty list returns without changes. As in the other Write methods, one
    ''' exception outside the custom-add guard stops the rest of the selection.
    ''' </summary>
    Friend Sub WriteDeadline(ByVal o_Map As clsMap, ByVal m_SelectedTopics As List(Of MindjetMindManager.Topic), _
            ByVal b_Deadline As Boolean)

        'This routine sets the deadline property of the entered set
        ' of selected topics based on the entered value argument

        If o_Map Is Nothing Then Exit Sub
        If m_SelectedTopics.Count <= 0 Then Exit Sub

        Try

            For Each m_Topic As MindjetMindManager.Topic In m_SelectedTopics

                ' Removing a deadline below leaves DueDate and Task.Complete as they are. Only
                ' adding one touches them.
                If b_Deadline = True Then

                    'Add the icon to the topic

                    If e__DeadlineIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                        'The cached resource is not a stock icon; therefore, we assume
                        ' it is a custom icon database key also

                        If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconDeadlineSig) = False Then
                            If o_Map.HasMarkers() Then
                                Try
                                    m_Topic.Icons.AddCustomIconFromMap(My.Resources.T_IconDeadlineSig, True)
                                Catch ex As Exception
                                End Try
                            End If
                        End If

                    Else

                        'The cached resource is a stock resource; therefore, we can
                        ' work with it

                        If m_Topic.Icons.ContainsStockIcon(e__DeadlineIcon) = False Then
                            If o_Map.HasMarkers() Then
                                m_Topic.Icons.AddStockIcon(e__DeadlineIcon, True)
                            End If
                        End If

                    End If

                    'When we create a deadline on a previously undated action, add
                    ' today's date as a due date so it shows up like every other action
                    ' with a date

                    If m_Topic.Task.Complete = -1 Then m_Topic.Task.Complete = 0
                    ' The due date is written only when the field is not read-only. The Complete
                    ' and due-date steps above and here run even when the map has no markers and
                    ' no deadline icon was added.
                    If m_Topic.Task.DueDateReadOnly = False Then
                        ' #12/30/1899# is day zero of the OLE Automation date scale, and this
                        ' check treats it as "no due date". Only that value is replaced with
                        ' today, so an existing due date is never overwritten.
                        If m_Topic.Task.DueDate = #12/30/1899# Then
                            m_Topic.Task.DueDate = Date.Today
                        End If
                    End If

                Else

                    'Remove the icon from the topic

                    If e__DeadlineIcon = MindjetMindManager.MmStockIcon.mmStockIconUnknown Then

                        'The cached resource is not a stock icon; therefore, we assume
                        ' it is a custom icon database key also

                        If m_Topic.Icons.ContainsCustomIcon(My.Resources.T_IconDeadlineSig) Then
                            m_Topic.Icons.RemoveCustomIcon(My.Resources.T_IconDeadlineSig)
                        End If

                    Else

                        'The cached resource is a stock resource; therefore, we can
                        ' work with it

                        If m_Topic.Icons.ContainsStockIcon(e__DeadlineIcon) Then
                            m_Topic.Icons.RemoveStockIcon(e__DeadlineIcon)
                        End If

                    End If

                End If

            Next m_Topic

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Interface Methods - Resources (Partners, Manager, Owner) And Assets (URLs, ToDos, Contacts)"

    ''' <summary>
    ''' The result replaces Task.Resources entirely. With no partners, manager or owner, the topic's
    ''' resources are cleared to an empty string. A failure on the assignment is ignored.
    ''' </summary>
    Friend Sub WriteResources(ByVal m_Topic As MindjetMindManager.Topic, ByVal o_VCO As clsVCO, _
            ByVal b_UseRaw As Microsoft.VisualBasic.TriState, ByVal o_Assets As clsAssets)

        'This routine updates the resources text on the entered topic according
        ' to the associated VCO property values

        Dim s_VCOResourcesText As String = String.Empty

        'Note that the requirement is clearly that people's names only
        ' start with the @ character. Subproject owners and accountables
        ' do not

        'Get the partners ...
        Dim s_Partners As New List(Of clsVCOAsset)
        o_VCO.VCOAssets.GetList(s_Partners, _
            clsAsset.enumRole.asr_ActivityPartner, b_UseRaw)

        Dim i_OwnerID As Integer
        Dim o_Owner As clsAsset

        Dim i_ManagerID As Integer
        Dim o_Manager As clsAsset

        ' Partners come first, each prefixed with "@" and separated by commas with no spaces. For
        ' example, partners P1 and P2, manager M and owner O give "@P1,@P2,M,O".
        If s_Partners.Count > 0 Then
            For Each o_Partner As clsVCOAsset In s_Partners
                If s_VCOResourcesText.Length > 0 Then s_VCOResourcesText &= ","
                s_VCOResourcesText &= "@" & o_Assets(o_Partner.ID).Name
            Next o_Partner
        End If

        'Next, get the manager ...
        i_ManagerID = o_VCO.VCOAssets(clsAsset.enumRole.asr_ActivityManager, b_UseRaw)
        ' An ID of 0 means no manager is assigned. Manager and owner are also skipped when the
        ' asset lookup gives Nothing.
        If i_ManagerID <> 0 Then
            o_Manager = o_Assets(i_ManagerID)
            If o_Manager IsNot Nothing Then
                If s_VCOResourcesText.Length > 0 Then s_VCOResourcesText &= ","
                s_VCOResourcesText &= o_Manager.Name
            End If
        End If

        'Next, get the owner ...
        i_OwnerID = o_VCO.VCOAssets(clsAsset.enumRole.asr_ActivityOwner, b_UseRaw)
        ' There is no de-duplication. An asset that is both manager and owner appears twice, for
        ' example "M,M".
        If i_OwnerID <> 0 Then
            o_Owner = o_Assets(i_OwnerID)
            If o_Owner IsNot Nothing Then
                If s_VCOResourcesText.Length > 0 Then s_VCOResourcesText &= ","
                s_VCOResourcesText &= o_Owner.Name
            End If
        End If

        'Finally, apply the new value to the topic
        Try : m_Topic.Task.Resources = s_VCOResourcesText : Catch ex As Exception : End Try

    End Sub

#End Region

End Class
