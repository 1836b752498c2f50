Friend Class clsVCOWrappers
    Private o__Wrappers As Dictionary(Of Guid, clsVCOWrapper)
    ''' <summary>
    ''' Holds two arrowhead settings, index 0 and index 1. Both start as UseDefault until set
    ''' through ConnectionHasArrow.
    ''' </summary>
    Private b__ConnectionHasArrow() As TriState = {TriState.UseDefault, TriState.UseDefault}

    ''' <summary>
    ''' Afterwards the Wrappers property creates a new empty dictionary on its next read, so the
    ''' object stays usable.
    ''' </summary>
    Friend Sub Destroy()

        If Not o__Wrappers Is Nothing Then
            o__Wrappers.Clear()
            o__Wrappers = Nothing
        End If

    End Sub
    Friend ReadOnly Property Wrappers() As Dictionary(Of Guid, clsVCOWrapper)
        Get
            If o__Wrappers Is Nothing Then
                o__Wrappers = New Dictionary(Of Guid, clsVCOWrapper)
            End If
            Return (o__Wrappers)
        End Get
    End Property
    ''' <summary>
    ''' Looks up without creating the dictionary. Returns Nothing for an unknown Guid or before
    ''' anything has been added.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal g_Guid As Guid) As clsVCOWrapper
        Get
            Dim o_Wrapper As clsVCOWrapper = Nothing
            If Not o__Wrappers Is Nothing Then
                If o__Wrappers.ContainsKey(g_Guid) Then
                    o_Wrapper = o__Wrappers.Item(g_Guid)
                End If
            End If
            Return (o_Wrapper)
        End Get
    End Property
    ''' <summary>
    ''' On a duplicate Guid the wrapper already stored is returned and the one passed in is dropped.
    ''' Callers should use the returned wrapper.
    ''' </summary>
    Friend Function Add(ByVal g_Guid As Guid, _
                        ByVal o_Wrapper As clsVCOWrapper) As clsVCOWrapper

        ' Adds a new clsWrapper object to the collection.
        Dim o_Wrp As clsVCOWrapper = Me.Item(g_Guid)
        If o_Wrp Is Nothing Then
            Me.Wrappers.Add(g_Guid, o_Wrapper)
            o_Wrp = Me.Wrappers.Item(g_Guid)
        End If
        Return (o_Wrp)
    End Function
    ''' <summary>
    ''' Only indices 0 and 1 are valid. Other indices read as UseDefault, and writes to them are
    ''' ignored.
    ''' </summary>
    Friend Property ConnectionHasArrow(ByVal i_Index As Integer) As TriState
        Get
            Dim b_HasArrow As TriState = TriState.UseDefault
            If i_Index >= 0 And i_Index <= 1 Then
                b_HasArrow = b__ConnectionHasArrow(i_Index)
            End If
            Return (b_HasArrow)
        End Get
        Set(ByVal b_HasArrow As TriState)
            If i_Index >= 0 And i_Index <= 1 Then
                b__ConnectionHasArrow(i_Index) = b_HasArrow
            End If
        End Set
    End Property
    Friend Sub ApplyDefaultArrowheads()

        ' Applies the default base and topic arrowheads for the connection if
        ' the property setting for the connection is "Use Default". This is
        ' done only for the connection created between the base and a topic. All
        ' other connections work parent-child and do not need to be set this way.
        If o__Wrappers IsNot Nothing Then
            For Each o_VCOkv As KeyValuePair(Of Guid, clsVCOWrapper) In Me.Wrappers
                With o_VCOkv.Value
                    ' Only relationship wrappers are touched, and only where they still say
                    ' UseDefault. Explicit per-link settings are kept.
                    If .WrapperType = clsVCOWrapper.enumVCOWrapperType.cwt_Relationship Then
                        If .ConnectionHasArrow(0) = TriState.UseDefault Then .ConnectionHasArrow(0) = Me.ConnectionHasArrow(0)
                        If .ConnectionHasArrow(1) = TriState.UseDefault Then .ConnectionHasArrow(1) = Me.ConnectionHasArrow(1)
                    End If
                End With
            Next o_VCOkv
        End If
    End Sub
    Friend Sub InheritBlocking()

        If o__Wrappers IsNot Nothing Then
            For Each o_VCOkv As KeyValuePair(Of Guid, clsVCOWrapper) In o__Wrappers
                With o_VCOkv.Value
                    If .WrapperType = clsVCOWrapper.enumVCOWrapperType.cwt_Topic Then
                        ' Starts only from root topics that have children. A lone root has nothing
                        ' to pass blocking down to.
                        If Not .HasParentWrapper AndAlso .HasChildWrappers Then .InheritBlocking()
                    End If
                End With
            Next o_VCOkv
        End If

    End Sub
    Friend Sub InheritGenericProperties()

        ' Passes the processing to the InheritGenericProperties method
        ' of the root topic wrappers.
        If o__Wrappers IsNot Nothing Then
            For Each o_VCOkv As KeyValuePair(Of Guid, clsVCOWrapper) In o__Wrappers
                With o_VCOkv.Value
                    If .WrapperType = clsVCOWrapper.enumVCOWrapperType.cwt_Topic Then
                        ' Roots get Nothing as the parent to inherit from, so they keep their own
                        ' settings.
                        If Not .HasParentWrapper Then .InheritGenericProperties(Nothing)
                    End If
                End With
            Next o_VCOkv
        End If
    End Sub
    Friend Sub ConnectDependencies()

        If o__Wrappers IsNot Nothing Then
            For Each o_VCOkv As KeyValuePair(Of Guid, clsVCOWrapper) In o__Wrappers
                With o_VCOkv.Value
                    ' Receives the whole dictionary so that dependencies can be resolved by Guid.
                    ' This applies to any viable wrapper, not just topics.
                    If .IsViable Then .ConnectDependencies(o__Wrappers)
                End With
            Next o_VCOkv
        End If
    End Sub
    Friend Sub CalculateNextAction()

        ' NB! This method must work so all potential sources are resolved and
        ' therefore cannot be done recursively topic by topic.

        If o__Wrappers IsNot Nothing Then
            For Each o_VCOkv As KeyValuePair(Of Guid, clsVCOWrapper) In o__Wrappers
                With o_VCOkv.Value
                    If .WrapperType = clsVCOWrapper.enumVCOWrapperType.cwt_Topic Then
                        If .IsViable Then .CalculateNextAction(Me)
                    End If
                End With
            Next o_VCOkv
        End If
    End Sub
    Friend Function PublishVCOEdits(ByVal b_Apply As Boolean, _
                                    ByVal o_DashDoc As clsSourceDoc) As Integer

        ' Saves all the VCO edits to the source doc in as few Close-Open-Save 
        ' operations as possible. Returns the number of changes made on save.

        ' Abort if no changes to make
        Dim i_NumChanges As Integer = 0

        ' This pass only detects whether any edit exists. The value 1 is a flag, not a count. When
        ' b_Apply is False the function returns 1 if any wrapper has edits, else 0.
        For Each o_vcowkv As KeyValuePair(Of Guid, clsVCOWrapper) In Me.Wrappers
            If o_vcowkv.Value.HasVCOEdits Then i_NumChanges = 1 : Exit For
        Next o_vcowkv

        If i_NumChanges > 0 And b_Apply Then

            ' Load unique source doc IDs into a list
            Dim o_SrcDocIDs As New List(Of Integer)
            ' Grouping by source document lets each document be acquired and released once,
            ' however many wrappers point to it.
            For Each o_vcowkv As KeyValuePair(Of Guid, clsVCOWrapper) In Me.Wrappers
                If o_vcowkv.Value.HasVCOEdits AndAlso Not o_SrcDocIDs.Contains(o_vcowkv.Value.VCO.GhostVCO.SourceDocID) Then
                    o_SrcDocIDs.Add(o_vcowkv.Value.VCO.GhostVCO.SourceDocID)
                End If
            Next o_vcowkv

            ' Iterate, changing as many wrapper VCOs per document
            i_NumChanges = 0
            Dim o_Doc As Mindjet.MindManager.Interop.Document
            Dim o_Map As clsMap = Nothing
            Dim s_GUID As String
            Dim o_Target As Mindjet.MindManager.Interop.Topic
            Dim i_Changes As Integer
            Dim b_Existing As Boolean = False

            For Each i_DocID As Integer In o_SrcDocIDs
                o_Doc = Nothing
                For Each o_vcowkv As KeyValuePair(Of Guid, clsVCOWrapper) In Me.Wrappers
                    With o_vcowkv.Value
                        If .HasVCOEdits AndAlso .VCO.GhostVCO.SourceDocID = i_DocID Then
                            ' This wrapper VCO (this device) can be updated in passing, get the doc
                            If o_Doc Is Nothing Then
                                o_Doc = Commons.f_AcquireMMDocument(.VCO.GhostVCO.SourceDocPath, b_Existing)
                                o_Map = ConnectFunctions.o_G.Maps(o_Doc, False)
                                If Not o_Map Is Nothing Then o_Map.HasUnscannedChanges(False) = True
                            End If
                            ' Save the change to the doc (and the VCO)
                            i_Changes = .PublishVCOEdits(b_Apply, o_Doc)
                            If i_Changes > 0 AndAlso o_DashDoc.DocumentType = Commons.enumDocumentType.edt_LocalMap Then
                                ' NON-DISTRIBUTED Sync scenario: immediately
                                ' update the dashboard VCO, because publishing
                                ' will not take place due to the lack of 
                                ' traveler and sync file, so the user needs to 
                                ' see the effect of the edit action without
                                ' having to reload the dashboard manually.
                                If Not o_DashDoc.SourceMap Is Nothing AndAlso .VCO.VCOGuid <> Guid.Empty Then
                                    ' The topic lookup expects the Guid as Base64 of its 16 bytes,
                                    ' not its usual string form.
                                    s_GUID = Convert.ToBase64String(.VCO.VCOGuid.ToByteArray)
                                    o_Target = o_DashDoc.SourceMap.Range(Mindjet.MindManager.Interop.MmRange.mmRangeAllTopics, False).FindByGuid(s_GUID)
                                    If Not o_Target Is Nothing Then
                                        ' Update the parent VCO on the dash topic
                                        ' (the source doc VCO is always the same
                                        ' as the dashboard doc). Fortunately this
                                        ' information is held on the ghost VCO
                                        .VCO.VCOGuid = .VCO.GhostVCO.VCOGuid
                                        .VCO.SourceDoc = .VCO.GhostVCO.SourceDoc
                                        .VCO.SourceDocID = .VCO.GhostVCO.SourceDocID
                                        .VCO.SourceDocPath = .VCO.GhostVCO.SourceDocPath
                                        .VCO.SourceDocType = .VCO.GhostVCO.SourceDocType
                                        o_Target("http://www.peldelix.com/resultsmanager/3").SetAttributeValue( _
                                                       "GhostVCO", .VCO.XML _
                                                       )
                                    End If
                                End If
                            End If
                            i_NumChanges += i_Changes
                            ' The edit flag is cleared even when the wrapper reports 0 changes, so
                            ' it is not published again.
                            .HasVCOEdits = False
                        End If
                    End With
                Next o_vcowkv
                o_Target = Nothing
                ' Release the document
                If Not o_Doc Is Nothing Then
                    Commons.f_ReleaseDocument(o_Doc, b_Existing)
                    o_Doc = Nothing
                End If
                o_Map = Nothing
            Next i_DocID

        End If

        ' Return number of changes
        Return (i_NumChanges)

    End Function
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder)
        sb_Dump.AppendLine("<table width=""100%"" border=""1"" cellspacing=""0"" cellpadding=""3"" bgcolor=""#B6F6F5"">")

        ' Me.Wrappers must be read before the loop. It creates the dictionary if needed, so the
        ' loop over o__Wrappers never sees Nothing.
        Dim s_Title As String = String.Format("{0} VCO wrapper(s)", _
                                              Me.Wrappers.Count.ToString)
        For Each o_VCOW_kv As KeyValuePair(Of Guid, clsVCOWrapper) In o__Wrappers
            o_VCOW_kv.Value.Dump(sb_Dump, Me, s_Title)
            ' Only the first row gets the title. For example, with 3 wrappers the first row reads
            ' "3 VCO wrapper(s)" and the rest get an empty title.
            s_Title = String.Empty
        Next o_VCOW_kv

        sb_Dump.AppendLine("</table>")

    End Sub
End Class
