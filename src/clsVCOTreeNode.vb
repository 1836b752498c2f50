Imports Mindjet.MindManager.Interop
Imports System.Xml
''' <summary>
''' One node of the result tree. It owns its sub nodes, keyed by node ID, and either references a
''' supplied VCO or owns a local one.
''' </summary>
Friend Class clsVCOTreeNode

#Region " Class properties "

    Private i__NodeID As Int32                          ' Internal unique ID for this node (autonumber). Index key for collections
    Private b__VCOIsLocal As Boolean = False            ' TRUE=VCO has been local defaulted. FALSE=VCO is from underlying assets collection
    Private o__VCO As clsVCO = Nothing                  ' Instance of VCO for this node
    Private b__Visible As Boolean = False               ' TRUE=This node should be rendered to map/treeview if possible. FALSE=OK not to render this node.
    Private o__ParentNode As clsVCOTreeNode = Nothing   ' Instance of parent node
    Private o__Assets As clsAssets = Nothing
    Private o__SubNodes As Dictionary(Of Int32, clsVCOTreeNode) ' Collection of child nodes

#End Region

#Region " New and Destroy "

    ' ###################################################
    ' Method    : New
    ' Purpose   : 
    ' Parameter : i_NodeID (Int32)
    '             o_ParentNode (clsVCOTreeNode)
    '             o_VCO (clsVCO)
    '             o_Assets (clsAssets)
    ' Notes     : 
    ' ###################################################
    Friend Sub New(ByVal i_NodeID As Int32, ByVal o_ParentNode As clsVCOTreeNode, ByVal o_VCO As clsVCO, ByVal o_Assets As clsAssets)

        ' Set class variables
        i__NodeID = i_NodeID
        ' Parent and assets are held as references only. Destroy drops them without destroying
        ' them.
        o__ParentNode = o_ParentNode
        o__Assets = o_Assets
        ' With no VCO, the node owns a locally made one. A supplied VCO is only referenced and is
        ' never destroyed by this node.
        If (o_VCO Is Nothing) Then
            ' Create a local VCO
            b__VCOIsLocal = True
            o__VCO = New clsVCO(Nothing, o__Assets)
        Else
            ' Use underlying collection VCO
            o__VCO = o_VCO
        End If

    End Sub ' New

    ' ###################################################
    ' Method    : Destroy
    ' Purpose   : 
    ' Parameter : None
    ' Notes     : 
    ' ###################################################
    Friend Sub Destroy()
        If (Not o__SubNodes Is Nothing) Then
            ' Each child is destroyed before the dictionary is cleared. Clearing inside the loop
            ' would change the collection while it is being enumerated.
            For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In o__SubNodes
                e.Value.Destroy()
            Next
            o__SubNodes.Clear()
            o__SubNodes = Nothing
        End If
        ' Back references are cleared so that a destroyed subtree no longer holds its parent or
        ' the assets.
        o__ParentNode = Nothing
        o__Assets = Nothing
        ' Only a locally made VCO is destroyed here. A supplied VCO is just dereferenced, so other
        ' holders keep a usable object.
        If (Not o__VCO Is Nothing) Then
            If (b__VCOIsLocal) Then
                ' Don't remove underlying VCO object
                o__VCO.Destroy()
            End If
            o__VCO = Nothing
        End If
    End Sub ' Destroy

#End Region

#Region " User defined properties "

    ' ###################################################
    ' Property  : ID (READ ONLY)
    ' Type      : Int32
    ' Purpose   : Returns the key used to index the external collection.
    '             Value is set on class instantiation.
    ' Notes     : 
    ' ###################################################
    Friend ReadOnly Property ID() As Int32
        Get
            Return Me.i__NodeID
        End Get
    End Property

    ' ###################################################
    ' Property  : VCO (READ ONLY)
    ' Type      : clsVCO
    ' Purpose   : Returns an instance of VCO referred to by this node. May be a
    '             reference to an actual VCO item in external collection, or a
    '             locally defined dummy VCO.
    '             Value is set on class instantiation.
    ' Notes     : 
    ' ###################################################
    Friend ReadOnly Property VCO() As clsVCO
        Get
            ' This never returns Nothing. If the field has been cleared, a fresh VCO built from
            ' o__Assets is stored and returned.
            If (Me.o__VCO Is Nothing) Then
                Me.o__VCO = New clsVCO(Nothing, Me.o__Assets)
            End If
            Return Me.o__VCO
        End Get
    End Property

    ' ###################################################
    ' Property  : IsOrderingNode (READ ONLY)
    ' Type      : Boolean
    ' Purpose   : Returns TRUE=This node is referring to an ordering node.
    '                    FALSE=This node is referring to a non-ordering node.
    ' Notes     : 
    ' ###################################################
    Friend ReadOnly Property IsOrderingNode() As Boolean
        Get
            ' This goes through the VCO property, so a cleared VCO is rebuilt rather than causing
            ' a failure.
            Return VCO.IsOrderingColumn
        End Get
    End Property

    ' ###################################################
    ' Property  : Visible
    ' Type      : Boolean
    ' Purpose   : References whether this node is a candidate for rendering.
    '             Caller is responsible for managing setting this to TRUE/FALSE
    ' Notes     : 
    ' ###################################################
    Friend Property Visible() As Boolean
        Get
            Return Me.b__Visible
        End Get
        Set(ByVal value As Boolean)
            ' Visibility only latches on. Assigning False never clears it, so once a node is
            ' marked visible it stays visible for the life of the node.
            Me.b__Visible = Me.b__Visible Or value
        End Set
    End Property

    ' ###################################################
    ' Property  : HasParentNode (READ ONLY)
    ' Type      : Boolean
    ' Purpose   : Returns TRUE=Parent node has been specified
    '             Returns FALSE=Parent node has not been specified
    ' Notes     : 
    ' ###################################################
    Friend ReadOnly Property HasParentNode() As Boolean
        Get
            Return Not (Me.o__ParentNode Is Nothing)
        End Get
    End Property

    ' ###################################################
    ' Property  : ParentNode
    ' Type      : clsVCOTreeNode
    ' Purpose   : Returns the parent node of this node
    ' Notes     : 
    ' ###################################################
    Friend Property ParentNode() As clsVCOTreeNode
        Get
            Return Me.o__ParentNode
        End Get
        Set(ByVal value As clsVCOTreeNode)
            Me.o__ParentNode = value
        End Set
    End Property

    ' ###################################################
    ' Property  : HasSubNodes (READ ONLY)
    ' Type      : Boolean
    ' Purpose   : Returns TRUE=Children(1 or more subnodes are defined)
    '             Returns FALSE=No subnodes have been defined
    ' Notes     : 
    ' ###################################################
    Friend ReadOnly Property HasSubNodes() As Boolean
        Get
            ' The field is checked directly, so asking never allocates the dictionary, unlike
            ' SubNodes, which creates it on first access.
            Dim ret As Boolean = False
            If Not (Me.o__SubNodes Is Nothing) Then
                ret = (Me.o__SubNodes.Count > 0)
            End If
            Return ret
        End Get
    End Property

    ' ###################################################
    ' Property  : SubNodes (READ ONLY)
    ' Type      : Dictionary(Of Int32,clsVCOTreeNode)
    ' Purpose   : Collection containing instances of clsVCOTreeNode
    ' Notes     : 
    ' ###################################################
    Friend ReadOnly Property SubNodes() As Dictionary(Of Int32, clsVCOTreeNode)
        Get
            If (Me.o__SubNodes Is Nothing) Then
                Me.o__SubNodes = New Dictionary(Of Int32, clsVCOTreeNode)
            End If
            Return Me.o__SubNodes
        End Get
    End Property

    ' ###################################################
    ' Property  : SubNode (READ ONLY)
    ' Type      : clsVCOTreeNode
    ' Purpose   : Returns a reference to the node that has a VCO selected.
    '             If VCO is not defined in our list of sub nodes then Nothing is returned
    ' Notes     : 
    ' ###################################################
    Default Friend ReadOnly Property Item(ByVal o_VCO As clsVCO) As clsVCOTreeNode
        Get
            Dim o_Node As clsVCOTreeNode = Nothing
            If (Not o_VCO Is Nothing) Then
                If (Me.HasSubNodes) Then
                    For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In Me.SubNodes
                        ' The match is by object identity with Is, not by value, so an equal but
                        ' separate VCO is not found. The scan is linear and stops at the first
                        ' match.
                        If (e.Value.VCO Is o_VCO) Then
                            o_Node = e.Value
                            Exit For
                        End If
                    Next
                End If
            End If
            Return o_Node
        End Get
    End Property

    ' ###################################################
    ' Method    : HasSubNodeVCO
    ' Type      : Boolean
    ' Purpose   : Returns TRUE=SubNode has a reference to the VCO object
    '             Returns FALSE=SubNode does not have a reference to the VCO object
    ' Notes     : 
    ' ###################################################
    Friend Function HasSubNodeVCO(ByVal o_VCO As clsVCO) As Boolean
        Dim b_Found As Boolean = False
        If (Not o_VCO Is Nothing) Then
            If (Me.HasSubNodes) Then
                For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In Me.SubNodes
                    If (e.Value.VCO Is o_VCO) Then
                        b_Found = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return b_Found
    End Function

#End Region

#Region " User defined methods "

    ' ###################################################
    ' Method    : AddSubNode
    ' Purpose   : Adds a subnode to the parent node. 
    ' Parameter : i_NodeID (Int32)
    '             o_VCO (clsVCO)
    ' Notes     : 
    ' ###################################################
    Friend Function AddSubNode(ByVal i_NodeID As Int32, ByVal o_VCO As clsVCO) As clsVCOTreeNode
        With Me.SubNodes
            ' Each ID is added only once. An existing ID returns the node already stored, and the
            ' o_VCO passed in is ignored.
            If (Not .ContainsKey(i_NodeID)) Then
                .Add(i_NodeID, New clsVCOTreeNode(i_NodeID, Me, o_VCO, Me.o__Assets))
            End If
            Return .Item(i_NodeID)
        End With
    End Function ' AddSubNode

    ' ###################################################
    ' Method    : PrefillOrderingNode
    ' Purpose   : Sets up context sensitive labels for the VCO that explains
    '             what each tree branch is used for.
    ' Parameters: o_MapQuery is used for reporting the "Found X VCOs" message.
    ' Notes     : 
    ' ###################################################
    Friend Sub PrefillOrderingNode(ByVal o_MapQuery As clsMapQuery, Optional ByVal o_VCONodeTree As clsVCOTree = Nothing)
        With Me.VCO
            If (Me.o__ParentNode Is Nothing) Then
                ' Root node
                If (Not o_VCONodeTree Is Nothing) Then
                    ' The leaf count fills the root summary only when a tree is passed in.
                    .Summary = String.Format(My.Resources.T_ColRootSummary, o_VCONodeTree.LeafCount.ToString)
                End If
                Dim i_Sessions As Int32 = 0
                Dim s_Assets() As String = {}
                Dim s_SearchCriteria() As String = {}
                Dim i_AssetsSQLCounter As Int32 = 0

                ' Report number and name of sessions
                Dim sb_SessionList As New System.Text.StringBuilder
                ' The call fills the session count and the parallel arrays. Entry x is shown
                ' one-based, so x=0 prints as "[1] asset (criteria)".
                If (ConnectFunctions.o_G.Database.GetSessionManifest(True, i_Sessions, s_Assets, s_SearchCriteria, i_AssetsSQLCounter)) Then
                    For x = 0 To i_Sessions - 1
                        ' Rows are numbered from 1 for display, while the arrays are read from
                        ' index 0.
                        sb_SessionList.AppendLine(String.Format("[{0}] {1} ({2})", (x + 1).ToString, s_Assets(x), s_SearchCriteria(x)))
                    Next
                End If

                ' Report any errors
                If Not (o_MapQuery Is Nothing) Then
                    If (o_MapQuery.HasErrors()) Then
                        For Each s In o_MapQuery.ErrorLog
                            sb_SessionList.AppendLine(s)
                        Next
                    End If
                End If

                ' Report results overall
                .Description = String.Format(My.Resources.T_ColRootXDescription, _
                                                            vbNewLine, _
                                                            i_Sessions.ToString, _
                                                            i_AssetsSQLCounter.ToString, _
                                                            o_VCONodeTree.LeafCount.ToString, _
                                                            sb_SessionList.ToString, _
                                                            Now.ToString)
                .XDescription = String.Empty
                sb_SessionList = Nothing
            Else
                ' Not the root node
                If (.IsOrderingColumn()) Then
                    ' If we are rendering an ordering column, are the fields set? 0=No 1=Yes
                    If (.HasCommitted And (Not .HasCommittedRaw)) Then .CommittedRaw = .Committed
                    If (.HasPriority And (Not .HasPriorityRaw)) Then .PriorityRaw = .Priority
                    If (.HasDTStart And (Not .HasDTStartRaw)) Then .DTStartRaw = .DTStart
                    If (.HasDTEnd And (Not .HasDTEndRaw)) Then .DTEndRaw = .DTEnd

                    ' If we are rendering an ordering column, are the labels set?
                    If (.Summary.Length = 0) Then .SQLSetOrderingSummary()
                End If
            End If
        End With

        ' Cascade the call to sub nodes
        If (Me.HasSubNodes) Then
            For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In Me.SubNodes
                ' Children get Nothing for both arguments. The root branch above is chosen by the
                ' missing parent node, not by these arguments, so only the true root builds the
                ' session report.
                e.Value.PrefillOrderingNode(Nothing, Nothing)
            Next
        End If
    End Sub ' PrefillOrderingNode

    ' ###################################################
    ' Method    : ValidateVisible
    ' Purpose   : 
    ' Parameters : 
    ' Returns   : Visible property for this node
    ' Notes     : Cascades up the tree from leaf to root node.
    ' ###################################################
    Friend Function ValidateVisible() As Boolean
        ' Cascade the call to sub nodes
        If (Me.HasSubNodes) Then
            For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In Me.SubNodes
                ' VB Or does not short-circuit, so every child is validated even after a visible
                ' one is found. Any visible descendant marks this node visible.
                Me.Visible = Me.Visible Or e.Value.ValidateVisible
            Next
        End If

        ' Return indicator whether sub nodes are visible
        Return Visible
    End Function

    ' ###################################################
    ' Method    : RenderToTopicAPI
    ' Purpose   : 
    ' Notes     : We are coming into this method with a VCO reference and a topic reference representing the parent object.
    ' 1) Write the ordering column to the parent topic
    ' 2) Write all sub ordering columns
    ' ###################################################
    Friend Sub RenderToTopicAPI(ByVal m_ParentTopic As Mindjet.MindManager.Interop.Topic, ByVal b_SuppressTopic As Boolean)
        ' Because this is the constant True, the notes check below reduces to HasXDescription.
        ' XDescription wins whenever it is present and its notes stay editable, while Description
        ' notes are locked read-only.
        Const b_SuppressNotesOnSummary As Boolean = True

        ' Are we rendering asset lables?
        Dim b_RenderAssignments As Boolean = True

        ' We need a VCOAsset list to pull values back from
        Dim o_VCOAsset As clsVCOAsset
        Dim o_VCOAssets As New List(Of clsVCOAsset)

        ' OK, get the work area, the pointer at the ancestor of this topic node.
        Dim m_ChildTopic As Mindjet.MindManager.Interop.Topic = m_ParentTopic
        Dim i_ColorValue As Int32

        ' Set progress status
        ConnectFunctions.o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Rendering, "", "")

        ' Should we render this VCO or suppress it?
        If Not (b_SuppressTopic) Then
            ' When suppressed, m_ChildTopic stays the parent topic. Nothing is written for this
            ' node, and its children attach directly under the parent topic.
            m_ChildTopic = m_ParentTopic.AddSubTopic(Me.VCO.Summary)

            ' Caution with column types
            If (Me.VCO.OrderingColumnName.Length > 0) Then
                ' For role, raw and group ordering columns, labels, icons and colours from assets
                ' are skipped, and so is WriteResources. Hyperlink assets further down are still
                ' written for them.
                Select Case Me.VCO.OrderingColumnName
                    Case "ast_role", "ast_raw", "ast_group"
                        b_RenderAssignments = False
                End Select
            End If

            ' Hidden properties (not shared with user)
            m_ChildTopic("http://www.peldelix.com/resultsmanager/3").SetAttributeValue("Exclude", XmlConvert.ToString(True))
            ' Every rendered topic gets the Exclude attribute. Only non-ordering topics also carry
            ' the VCO XML as GhostVCO.
            If (Me.VCO.OrderingColumnName.Length = 0) Then
                ' For all non-ordering column topics, the ghost topic is the VCO item
                m_ChildTopic("http://www.peldelix.com/resultsmanager/3").SetAttributeValue("GhostVCO", Me.VCO.XML)
            End If

            ' Notes
            If (b_SuppressNotesOnSummary And Me.VCO.HasXDescription) Then
                ' Don't allow new assets to show at summary level on maps
                m_ChildTopic.Notes.TextXHTML = Me.VCO.XDescription
            Else
                If (Me.VCO.HasDescription) Then
                    ' Plain description text is converted to XHTML, and the note is locked against
                    ' editing.
                    m_ChildTopic.Notes.TextXHTML = Utilities.f_StringToXHTML(Me.VCO.Description)
                    m_ChildTopic.Notes.ReadOnly = True
                End If
            End If

            ' Commited icon
            If (Me.VCO.HasCommittedRaw) Then
                If Me.VCO.CommittedRaw Then
                    ' Signatures starting with urn:mindjet: are stock icons and are converted to a
                    ' code. Any other value is treated as a custom icon already in the map, and a
                    ' failure is swallowed so rendering goes on.
                    If (My.Resources.T_IconCommittedSig.StartsWith("urn:mindjet:")) Then
                        m_ChildTopic.Icons.AddStockIcon(Utilities.f_StockIconURNtoCode(My.Resources.T_IconCommittedSig), True)
                    Else
                        Try
                            m_ChildTopic.Icons.AddCustomIconFromMap(My.Resources.T_IconCommittedSig, True)
                        Catch ex As Exception
                            ' Can't do anything here
                        End Try
                    End If
                Else
                    If (My.Resources.T_IconSomedaySig.StartsWith("urn:mindjet:")) Then
                        m_ChildTopic.Icons.AddStockIcon(Utilities.f_StockIconURNtoCode(My.Resources.T_IconSomedaySig), True)
                    Else
                        Try
                            m_ChildTopic.Icons.AddCustomIconFromMap(My.Resources.T_IconSomedaySig, True)
                        Catch ex As Exception
                            ' Can't do anything here
                        End Try
                    End If
                End If
            End If
            ' Deadline Icon (Flag)
            If (Me.VCO.Deadline) Then
                If (My.Resources.T_IconDeadlineSig.StartsWith("urn:mindjet:")) Then
                    m_ChildTopic.Icons.AddStockIcon(Utilities.f_StockIconURNtoCode(My.Resources.T_IconDeadlineSig), True)
                Else
                    Try
                        m_ChildTopic.Icons.AddCustomIconFromMap(My.Resources.T_IconDeadlineSig, True)
                    Catch ex As Exception
                        ' Can't do anything here
                    End Try
                End If
            End If
            ' VCO Type Icon (Project/Subproject)
            If (Me.VCO.VCOType = clsVCO.enumVCOType.vct_Project) Then
                If (My.Resources.T_IconProjectSig.StartsWith("urn:mindjet:")) Then
                    m_ChildTopic.Icons.AddStockIcon(Utilities.f_StockIconURNtoCode(My.Resources.T_IconProjectSig), True)
                Else
                    Try
                        m_ChildTopic.Icons.AddCustomIconFromMap(My.Resources.T_IconProjectSig, True)
                    Catch ex As Exception
                        ' Can't do anything here
                    End Try
                End If
            ElseIf (Me.VCO.VCOType = clsVCO.enumVCOType.vct_Subproject) Then
                If (My.Resources.T_IconSubprojectSig.StartsWith("urn:mindjet:")) Then
                    m_ChildTopic.Icons.AddStockIcon(Utilities.f_StockIconURNtoCode(My.Resources.T_IconSubprojectSig), True)
                Else
                    Try
                        m_ChildTopic.Icons.AddCustomIconFromMap(My.Resources.T_IconSubprojectSig, True)
                    Catch ex As Exception
                        ' Can't do anything here
                    End Try
                End If
            End If

            ' Assets
            If (b_RenderAssignments) Then
                If (Me.VCO.IsOrderingColumn) Then
                    ' Ordering column
                    Me.VCO.VCOAssets.GetList(o_VCOAssets, clsAsset.enumRole.asr_None, TriState.UseDefault, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_None, TriState.UseDefault)
                Else
                    '  Underlying column
                    Me.VCO.VCOAssets.GetList(o_VCOAssets, clsAsset.enumRole.asr_None, TriState.True, clsAsset.enumType.ast_Tag, clsAsset.enumFormat.asf_None, TriState.UseDefault)
                End If
                For Each o_VCOAsset In o_VCOAssets
                    Dim o_Asset As clsAsset = Me.o__Assets(o_VCOAsset.ID)
                    If Not (o_Asset Is Nothing) Then
                        ' Assets whose value is blank or whitespace add nothing to the topic.
                        If Not (o_Asset.Value.Trim = String.Empty) Then
                            Select Case o_Asset.Format
                                Case clsAsset.enumFormat.asf_MindManagerTextLabel
                                    ' ##SUMMARY Format: Text Label with role-dependent inheritance
                                    ' Do we need to set sheet marker or global context marker?
                                    Dim s_Label As String = o_Asset.Value
                                    ' The label is adjusted for the asset's role before both the
                                    ' duplicate check and the add, so the check compares exactly
                                    ' what gets added.
                                    Utilities.p_SetInheritBlocked(s_Label, o_VCOAsset.Role)
                                    If Not (m_ChildTopic.TextLabels.ContainsTextLabel(s_Label)) Then
                                        m_ChildTopic.TextLabels.AddTextLabel(s_Label, True)
                                    End If

                                    ' Need to work out assets/contexts groups to delete if present.
                                    Select Case o_Asset.Group.Trim.ToUpper
                                        ' Only the Areas and Contexts groups also maintain the
                                        ' map's marker groups. Assets in any other group just get
                                        ' the topic label.
                                        Case My.Resources.T_AssetNameAreas.Trim.ToUpper, _
                                             My.Resources.T_AssetNameContexts.Trim.ToUpper

                                            Dim o_ThisMap As clsMap = ConnectFunctions.o_G.Maps(m_ChildTopic.Document, False)
                                            Dim b_MarkerExists As Boolean = o_ThisMap.HasMarkers()
                                            Dim s_AssetName As String = o_Asset.Name.Trim
                                            ' The marker name gets the same role adjustment as the
                                            ' topic label, so markers and labels compare equal.
                                            Utilities.p_SetInheritBlocked(s_AssetName, o_VCOAsset.Role)
                                            Dim b_MarkerRemoved As Boolean = False

                                            ' Cleanup: Remove any markers that are in the wrong group
                                            For Each o_MapMarkerGroup As MapMarkerGroup In m_ChildTopic.Document.MapMarkerGroups
                                                If (o_MapMarkerGroup.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel) Then
                                                    If (String.Compare(o_MapMarkerGroup.Name.Trim, o_Asset.Group.Trim, True) <> 0) Then
                                                        For Each o_MapMarker As MapMarker In o_MapMarkerGroup
                                                            If (o_MapMarker.Label.Trim.ToUpper = s_AssetName.ToUpper) Then
                                                                o_MapMarker.Delete()
                                                                b_MarkerRemoved = True
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                                If (b_MarkerRemoved) Then
                                                    Exit For
                                                End If
                                            Next

                                            ' Add markers as required
                                            Dim b_MarkerAdded As Boolean = False
                                            ' Only the first text-label group whose trimmed name
                                            ' matches the asset group, ignoring case, is used. If
                                            ' no group matches, no marker is added.
                                            For Each o_MapMarkerGroup As MapMarkerGroup In m_ChildTopic.Document.MapMarkerGroups
                                                ' Is this the correct group?
                                                If (o_MapMarkerGroup.Type = MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel) _
                                                  AndAlso _
                                                  (o_MapMarkerGroup.Name.Trim.ToUpper = o_Asset.Group.Trim.ToUpper) Then
                                                    ' Are we missing a marker that needs adding to this group?
                                                    For Each o_MapMarker As MapMarker In o_MapMarkerGroup
                                                        If (o_MapMarker.Label.Trim.ToUpper = s_AssetName.ToUpper) Then
                                                            b_MarkerAdded = True
                                                            Exit For
                                                        End If
                                                    Next

                                                    If Not (b_MarkerAdded) Then
                                                        Try
                                                            ' A failed add is swallowed so that one bad label
                                                            ' does not stop the rest of the topic from
                                                            ' rendering.
                                                            o_MapMarkerGroup.AddTextLabelMarker(s_AssetName)
                                                        Catch ex As Exception
                                                            ' Can't do anything here
                                                        End Try
                                                    End If
                                                    Exit For
                                                End If
                                            Next

                                        Case Else
                                            ' Context only

                                    End Select
                                Case clsAsset.enumFormat.asf_MindManagerStockIcon
                                    ' ##SUMMARY Format: Stock Icon
                                    m_ChildTopic.Icons.AddStockIcon(Utilities.f_StockIconURNtoCode(o_Asset.Value), True)

                                Case clsAsset.enumFormat.asf_MindManagerCustomIcon
                                    ' ##SUMMARY Format: Custom Icon
                                    Try
                                        ' The custom icon must already exist in the map. A failure
                                        ' is swallowed and the topic keeps rendering.
                                        m_ChildTopic.Icons.AddCustomIconFromMap(o_Asset.Value, True)
                                    Catch ex As Exception
                                        ' Can't do anything
                                    End Try

                                Case clsAsset.enumFormat.asf_MindManagerFillColour
                                    ' ##SUMMARY Format: Fill colour
                                    If Int32.TryParse(o_Asset.Value, System.Globalization.NumberStyles.HexNumber, Nothing, i_ColorValue) Then
                                        m_ChildTopic.FillColor.Value = i_ColorValue
                                    End If

                                Case clsAsset.enumFormat.asf_MindManagerFontColour
                                    ' ##SUMMARY Format: Text Label colour
                                    If Int32.TryParse(o_Asset.Value, System.Globalization.NumberStyles.HexNumber, Nothing, i_ColorValue) Then
                                        m_ChildTopic.TextColor.Value = i_ColorValue
                                    End If

                                Case Else
                                    ' ##SUMMARY Format: No match
                            End Select
                        End If
                    End If
                Next
            End If

            '------------------------------------------------------------------------------------------------------------------------
            ' If this is not an ordering column, then we need to set the links to the VCO
            If Not (Me.VCO.IsOrderingColumn) Then
                ' Guid is the *conformed* name in map
                ' sd_id is the actual name of the map as it appears in Windows
                ' sd_name is the actual name of the map as it appears in MindManager
                ' sd_path is the absolute path of the document as at sd_id

                If Not (Me.VCO.SourceDoc Is Nothing) AndAlso (Me.VCO.HasVCOGuid) Then
                    Select Case Me.VCO.SourceDoc.DocumentType
                        Case Commons.enumDocumentType.edt_LocalMap
                            ' The target topic is named by the Base64 of the GUID bytes.
                            ' RenderToTreeview builds its tag with the same encoding, so both must
                            ' change together. Only local maps get a link.
                            m_ChildTopic.CreateHyperlinkToTopicByGuid(System.Convert.ToBase64String(Me.VCO.VCOGuid.ToByteArray), Me.VCO.SourceDoc.FilePath)
                    End Select
                End If

            End If

            '-----------------------------------------------------------------------------------------------------------------------

            ' Hyperlinks (Might want to cascade?)
            If (Me.VCO.VCOAssets.GetList(o_VCOAssets, clsAsset.enumRole.asr_None, TriState.True, clsAsset.enumType.ast_Hyperlink, clsAsset.enumFormat.asf_None, TriState.UseDefault)) Then
                For Each o_VCOAsset In o_VCOAssets
                    m_ChildTopic.Hyperlinks.AddHyperlink(Me.o__Assets(o_VCOAsset.ID).Value)
                Next
            End If

            ' Task Percentage
            If (Me.VCO.HasPercentComplete) Then
                ' Do not set values < 0 or > 100
                If (Me.VCO.PercentComplete >= 0 And Me.VCO.PercentComplete <= 100) Then
                    m_ChildTopic.Task.Complete = Me.VCO.PercentComplete
                End If
            End If

            ' Priority
            If (Me.VCO.HasPriorityRaw) Then
                ' Do not set values < 1 or > 9
                If (Me.VCO.PriorityRaw > 0 And Me.VCO.PriorityRaw <= 9) Then
                    ' The raw number is cast straight to MmTaskPriority, so its numbering must
                    ' line up with that enum.
                    m_ChildTopic.Task.Priority = CType(Me.VCO.PriorityRaw, MmTaskPriority)
                End If
            End If

            ' Task Start Date
            If (Me.VCO.HasDTStartRaw) Then Utilities.f_WriteTopicStartDate(m_ChildTopic, Me.VCO.DTStartRaw)
            ' Task Due Date
            If (Me.VCO.HasDTEndRaw) Then
                m_ChildTopic.Task.DueDate = Me.VCO.DTEndRaw
                ' Recurrence is only written when a raw due date exists. A recurring item with no
                ' raw end date gets no recurrence.
                If (Me.VCO.IsRecurring) Then
                    Utilities.f_WriteRecurringTaskInfo(m_ChildTopic, Me.VCO.RTPeriod, Me.VCO.RTInterval)
                End If
            End If

            ' ** THIS IS THE BIT WHERE WE COPY JOURNAL ENTRIES FROM MAP TO MAP
            ' If this is an ordering column do not append native resource by default
            ' If this is the base column, do append native resource
            If (b_RenderAssignments) Then
                If (Me.VCO.IsOrderingColumn) Then
                    ' We pass in UseDefault for AppendDocumentNative as user wants to write out all resources everywhere
                    ConnectFunctions.o_E.WriteResources(m_ChildTopic, Me.VCO, TriState.UseDefault, Me.o__Assets)
                Else
                    ' We pass in TRUE for AppendDocumentNative as we only want to append the native document resource at raw level.
                    ConnectFunctions.o_E.WriteResources(m_ChildTopic, Me.VCO, TriState.True, Me.o__Assets)
                End If
            End If
        End If


        ' Cascade the call to sub nodes
        If (Me.HasSubNodes) Then
            For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In Me.SubNodes
                ' Hidden children are skipped along with their whole subtrees. ValidateVisible
                ' must run first so that a visible descendant lifts its ancestors' flags.
                If (e.Value.Visible) Then
                    e.Value.RenderToTopicAPI(m_ChildTopic, False)
                End If
            Next
        End If

        ' Cleanup
        m_ChildTopic = Nothing
    End Sub ' RenderToTopicAPI

    ' ###################################################
    ' Method    : RenderToTreeview
    ' Purpose   : 
    ' Parameter : o_VCOTree (clsVCOTree)
    '             o_TreeView (TreeView)
    '             o_TreeViewNode (TreeNode)
    ' Notes     : o_VCONodeTree.ID(s) must be in increasing order (Guarenteed)
    ' ###################################################
    Friend Sub RenderToTreeview(ByVal o_VCOTree As clsVCOTree, ByVal o_TreeView As TreeView, ByVal o_TreeViewNode As TreeNode)
        Dim s_Summary As String = String.Empty
        Dim i_Color As Int32 = Nothing
        Dim b_TopLevel As Boolean = False
        Dim s_tvnImage As String = String.Empty
        Dim s_tvnKey As String = String.Empty
        Dim s_tvnTip As String = String.Empty
        Dim s_tvnTag As String = String.Empty
        Dim b_NodeIsActionable As Boolean = False

        ' A missing parent tree node means this is the tree root. Its text and colour come from
        ' o_VCOTree, and its tag is document#guid only when both parts are non-empty.
        If (o_TreeViewNode Is Nothing) Then
            '......................................................
            ' Root node of tree
            '......................................................
            s_Summary = o_VCOTree.TitleText
            i_Color = o_VCOTree.TitleColour
            b_TopLevel = True
            s_tvnImage = My.Resources.T_TreeviewIconQuery
            s_tvnTip = Me.VCO.Summary
            If ((o_VCOTree.QueryDocument.Length > 0) And (o_VCOTree.QueryGuid.Length > 0)) Then
                s_tvnTag = o_VCOTree.QueryDocument & "#" & o_VCOTree.QueryGuid
            End If
        Else
            '......................................................
            ' Branch nodes of tree
            '......................................................
            If Me.VCO.IsOrderingColumn Then
                ' Ordering column node
                s_Summary = Me.VCO.Summary
                p_tvnOrderingColumn(s_tvnImage, s_tvnTip, s_tvnTag)
            Else
                ' Un-ordered column node
                b_NodeIsActionable = True
                s_Summary = Me.VCO.Summary
                ' "#" is a marker that is resolved further down to FilePath#Base64 guid. The
                ' marker itself never reaches the Tag.
                s_tvnTag = "#"
                Select Case VCO.VCOType
                    Case clsVCO.enumVCOType.vct_Action
                        s_tvnImage = My.Resources.T_TreeviewIconJournal
                        ' An action with a percent complete shows a progress image chosen from
                        ' that percent. Other types get fixed icons, and unknown types fall back
                        ' to the journal icon.
                        If Me.VCO.HasPercentComplete Then
                            ' If there is no percent complete, keep this as a normal action icon not a progress bar
                            s_tvnImage = Utilities.f_PercentIndexToName(Utilities.f_PercentValueToIndex(Me.VCO.PercentComplete))
                        End If
                    Case clsVCO.enumVCOType.vct_Subproject
                        s_tvnImage = My.Resources.T_TreeviewIconSubproject
                    Case clsVCO.enumVCOType.vct_Project
                        s_tvnImage = My.Resources.T_TreeviewIconProject
                    Case Else
                        s_tvnImage = My.Resources.T_TreeviewIconJournal
                End Select
            End If
        End If

        ' Should we write out this node?
        Dim o_ChildNode As TreeNode
        ' An empty summary skips this node and its whole subtree.
        If (s_Summary.Length > 0) Then
            If (o_TreeViewNode Is Nothing) Then
                ' ...................................
                ' Adding first node to tree
                ' ...................................
                o_ChildNode = o_TreeView.Nodes.Add(Commons.f_FlattenText(s_Summary))
                o_ChildNode.NodeFont = New Font(o_TreeView.Font, FontStyle.Bold)
                If b_TopLevel Then
                    ' Color.FromArgb(Int32) takes alpha from the top byte, so TitleColour must
                    ' carry FF there to show as opaque.
                    o_ChildNode.ForeColor = Color.FromArgb(i_Color)
                End If
            Else
                ' ...................................
                ' Adding sub node
                ' ...................................
                o_ChildNode = o_TreeViewNode.Nodes.Add(Commons.f_FlattenText(s_Summary))
            End If

            ' Set ToolTip, if needed
            If (b_NodeIsActionable) Then
                ' The tooltip reads o_Node.Parent. That parent always exists here, because
                ' actionable nodes are only made in the branch path, under an existing tree node.
                p_SetNodeToolTip(o_ChildNode)
            Else
                If s_tvnTip.Length > 0 Then o_ChildNode.ToolTipText = s_tvnTip
            End If

            ' Set tag property, if needed
            If (s_tvnTag = "#") Then
                s_tvnTag = String.Empty
                If Not (Me.VCO.SourceDoc Is Nothing) AndAlso (Me.VCO.HasVCOGuid) Then
                    Select Case Me.VCO.SourceDoc.DocumentType
                        Case Commons.enumDocumentType.edt_LocalMap
                            s_tvnTag = Me.VCO.SourceDoc.FilePath & "#" & System.Convert.ToBase64String(Me.VCO.VCOGuid.ToByteArray)
                    End Select
                End If
            End If
            If s_tvnTag.Length > 0 Then o_ChildNode.Tag = s_tvnTag

            ' Add an image if we have one
            If s_tvnImage.Length > 0 Then
                ' The key reported back is used for both the normal and the selected image, so the
                ' icon does not change when the node is selected.
                If Utilities.f_AddBitmapToImageList(o_TreeView.ImageList, False, s_tvnImage, s_tvnKey) Then
                    o_ChildNode.ImageKey = s_tvnKey
                    o_ChildNode.SelectedImageKey = s_tvnKey
                End If
            End If

            ' Cascade the call to sub nodes
            If (Me.HasSubNodes) Then
                For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In Me.SubNodes
                    If (e.Value.Visible) Then
                        e.Value.RenderToTreeview(o_VCOTree, o_TreeView, o_ChildNode)
                    End If
                Next
            End If
        End If


    End Sub ' RenderToTreeview

    ''' <summary>
    ''' Both texts are wrapped at 40 characters. The parent's text fills the first slot and the
    ''' node's own indented text fills the second. Slots three to nine get their literal %n% tokens.
    ''' </summary>
    Private Sub p_SetNodeToolTip(ByVal o_Node As TreeNode)
        Dim s_ToolTip As String = ""
        ' Wrap text every 40 chars
        s_ToolTip = Commons.f_Format(My.Resources.T_Treeview_Topic_Tip, _
                        Commons.f_Wrap(o_Node.Parent.Text.Trim, 40), _
                        Commons.f_Indent(Commons.f_Wrap(o_Node.Text.Trim, 40)), _
                        "%3%", _
                        "%4%", _
                        "%5%", _
                        "%6%", _
                        "%7%", _
                        "%8%", _
                        "%9%")
        o_Node.ToolTipText = Commons.f_Pad(s_ToolTip, "", " ")
    End Sub

    ' ###################################################
    ' Sub       : p_tvnOrderingColumn
    ' Purpose   : Determines Image, Tooltip and Tag value for this ordering column (if present)
    ' Parameters: s_tvnImage (byRef String) - Icon for this node
    '             s_tvnTip (ByRef String) - Tooltip for this node
    '             s_tvnTag (ByRef String) - Tag value (usually filename#guid)
    ' Notes     : 
    ' ###################################################
    Private Sub p_tvnOrderingColumn(ByRef s_tvnImage As String, _
                                    ByRef s_tvnTip As String, _
                                    ByRef s_tvnTag As String)

        ' Set default values for these items
        s_tvnImage = My.Resources.T_TreeviewIconNoValue
        s_tvnTip = String.Empty
        s_tvnTag = String.Empty

        ' Perform switch on Ordering Column name 
        Select Case Me.VCO.OrderingColumnName.ToUpper
            Case "vco_type".ToUpper
                Select Case Me.VCO.VCOType
                    Case clsVCO.enumVCOType.vct_Action
                        s_tvnImage = My.Resources.T_TreeviewIconAction
                    Case clsVCO.enumVCOType.vct_Subproject
                        s_tvnImage = My.Resources.T_TreeviewIconSubproject
                    Case clsVCO.enumVCOType.vct_Project
                        s_tvnImage = My.Resources.T_TreeviewIconProject
                    Case clsVCO.enumVCOType.vct_Journal
                        s_tvnImage = My.Resources.T_TreeviewIconJournal
                End Select

            Case "vco_readonly".ToUpper
                If (Me.VCO.VCOReadOnly) Then
                    s_tvnImage = My.Resources.T_TreeviewIconReadOnly
                End If

            Case "vco_project".ToUpper
                If (Me.VCO.VCOType = clsVCO.enumVCOType.vct_Project) Then
                    s_tvnImage = My.Resources.T_TreeviewIconProject
                    s_tvnTag = "#" ' This indicates we should use the vcoGuid if available
                End If

            Case "vco_subproject".ToUpper
                If (Me.VCO.VCOType = clsVCO.enumVCOType.vct_Subproject) Then
                    s_tvnImage = My.Resources.T_TreeviewIconSubproject
                    s_tvnTag = "#" ' This indicates we should use the vcoGuid if available
                End If

            Case "vco_percent".ToUpper
                If (Me.VCO.HasPercentComplete) Then
                    s_tvnImage = Utilities.f_PercentIndexToName(Utilities.f_PercentValueToIndex(Me.VCO.PercentComplete))
                End If

            Case "vco_priority".ToUpper
                If (Me.VCO.HasPriority) Then
                    ' The derived priority is shifted down by one before lookup, so Priority 1
                    ' gives index 0. The raw value below is shifted the same way.
                    s_tvnImage = Utilities.f_PriorityIndexToName(Me.VCO.Priority - 1)
                End If
            Case "vco_priority_raw".ToUpper
                If (Me.VCO.HasPriorityRaw) Then
                    s_tvnImage = Utilities.f_PriorityIndexToName(Me.VCO.PriorityRaw - 1)
                End If

            Case "vco_dtstart".ToUpper
                If (Me.VCO.HasDTStart) Then
                    s_tvnImage = My.Resources.T_TreeviewIconDate
                End If
            Case "vco_dtstart_raw".ToUpper
                If (Me.VCO.HasDTStartRaw) Then
                    s_tvnImage = My.Resources.T_TreeviewIconDate
                End If

            Case "vco_dtend".ToUpper
                If (Me.VCO.HasDTEnd) Then
                    s_tvnImage = My.Resources.T_TreeviewIconDate
                End If
            Case "vco_dtend_raw".ToUpper
                If (Me.VCO.HasDTEndRaw) Then
                    s_tvnImage = My.Resources.T_TreeviewIconDate
                End If

            Case "vco_rt_period".ToUpper
                If (Me.VCO.IsRecurring) Then
                    s_tvnImage = My.Resources.T_TreeviewIconDate
                End If

            Case "vco_committed".ToUpper
                If (Me.VCO.HasCommitted) Then
                    If Me.VCO.Committed Then
                        s_tvnImage = My.Resources.T_TreeviewIconCommitted1
                    Else
                        s_tvnImage = My.Resources.T_TreeviewIconCommitted0
                    End If
                End If
            Case "vco_committed_raw".ToUpper
                If (Me.VCO.HasCommittedRaw) Then
                    If Me.VCO.CommittedRaw Then
                        s_tvnImage = My.Resources.T_TreeviewIconCommitted1
                    Else
                        s_tvnImage = My.Resources.T_TreeviewIconCommitted0
                    End If
                End If

            Case "vco_deadline".ToUpper
                If (Me.VCO.Deadline) Then
                    s_tvnImage = My.Resources.T_TreeviewIconDeadline
                End If

            Case "vco_nextaction".ToUpper
                If (Me.VCO.NextAction) Then
                    s_tvnImage = My.Resources.T_TreeviewIconNextAction
                End If

            Case "sd_id".ToUpper, "sd_name".ToUpper, "sd_path".ToUpper
                s_tvnImage = My.Resources.T_TreeviewIconSourceDoc
                If (Me.VCO.SourceDoc.FileName.Length > 0) Then
                    s_tvnTip = String.Format(My.Resources.T_colFilename, Me.VCO.SourceDoc.FileName)
                    ' Source document columns are tagged with the bare file path and no "#" part.
                    ' Tip and tag are set only when a file name exists.
                    s_tvnTag = Me.VCO.SourceDoc.FilePath
                End If
            Case "sd_type".ToUpper
                Select Case Me.VCO.SourceDoc.DocumentType
                    Case Commons.enumDocumentType.edt_LocalMap
                        s_tvnImage = My.Resources.T_TreeviewIconLocalMap
                        s_tvnTip = My.Resources.T_colFileTypeLocalMap
                    Case Commons.enumDocumentType.edt_LocalDirectory
                        s_tvnImage = My.Resources.T_TreeviewIconLocalDirectory
                        s_tvnTip = My.Resources.T_colFileTypeLocalDirectory
                End Select

            Case "ast_type".ToUpper, "ast_group".ToUpper, "ast_role".ToUpper
                Dim e_AssetType As clsAsset.enumType = clsAsset.enumType.ast_None
                Dim o_VCOAsset As clsVCOAsset
                ' The icon reflects the one asset that GetItem returns with no filters. When none
                ' is returned, the type stays ast_None and the no-value icon is kept.
                o_VCOAsset = Me.VCO.VCOAssets.GetItem(clsAsset.enumRole.asr_None, _
                                                         TriState.UseDefault, _
                                                         clsAsset.enumType.ast_None)
                If Not (o_VCOAsset Is Nothing) Then e_AssetType = Me.o__Assets(o_VCOAsset.ID).Type

                Select Case e_AssetType
                    Case clsAsset.enumType.ast_Tag
                        s_tvnImage = My.Resources.T_TreeviewIconTagAsset
                    Case clsAsset.enumType.ast_Contact
                        s_tvnImage = My.Resources.T_TreeviewIconContactAsset
                    Case clsAsset.enumType.ast_Hyperlink
                        s_tvnImage = My.Resources.T_TreeviewIconHyperlinkAsset
                    Case clsAsset.enumType.ast_Query
                        s_tvnImage = My.Resources.T_TreeviewIconQuery
                End Select

            Case "ast_inherit".ToUpper
                Dim o_VCOAsset As clsVCOAsset
                o_VCOAsset = Me.VCO.VCOAssets.GetItem(clsAsset.enumRole.asr_None, _
                                                      TriState.UseDefault, _
                                                      clsAsset.enumType.ast_None)
                If Not (o_VCOAsset Is Nothing) Then
                    If (Me.o__Assets(o_VCOAsset.ID).Inheritable) Then
                        s_tvnImage = My.Resources.T_TreeviewIconInheritable1
                        s_tvnTip = My.Resources.T_colAssetInheritable1
                    Else
                        s_tvnImage = My.Resources.T_TreeviewIconInheritable0
                        s_tvnTip = My.Resources.T_colAssetInheritable0
                    End If
                End If

            Case "ast_name".ToUpper, "ast_value".ToUpper, "ast_format".ToUpper
                Dim e_AssetFormat As clsAsset.enumFormat = clsAsset.enumFormat.asf_None
                Dim s_AssetValue As String = String.Empty
                Dim o_VCOAsset As clsVCOAsset
                o_VCOAsset = Me.VCO.VCOAssets.GetItem(clsAsset.enumRole.asr_None, _
                                                      TriState.UseDefault, _
                                                      clsAsset.enumType.ast_None)
                If Not (o_VCOAsset Is Nothing) Then
                    e_AssetFormat = Me.o__Assets(o_VCOAsset.ID).Format
                    s_AssetValue = Me.o__Assets(o_VCOAsset.ID).Value
                End If

                Select Case e_AssetFormat
                    Case clsAsset.enumFormat.asf_MindManagerPriority
                        s_tvnImage = My.Resources.T_TreeviewIconPriority
                    Case clsAsset.enumFormat.asf_MindManagerProgress
                        s_tvnImage = My.Resources.T_TreeviewIconAction
                    Case clsAsset.enumFormat.asf_MindManagerCustomIcon
                        s_tvnImage = My.Resources.T_TreeviewIconIcon
                    Case clsAsset.enumFormat.asf_MindManagerFillColour
                        s_tvnImage = My.Resources.T_TreeviewIconFillColour
                    Case clsAsset.enumFormat.asf_MindManagerFontColour
                        s_tvnImage = My.Resources.T_TreeviewIconFontColour
                    Case clsAsset.enumFormat.asf_MindManagerHyperlink
                        s_tvnImage = My.Resources.T_TreeviewIconHyperlinkAsset
                    Case clsAsset.enumFormat.asf_MindManagerResource
                        s_tvnImage = My.Resources.T_TreeviewIconContactAsset
                    Case clsAsset.enumFormat.asf_MindManagerTextLabel
                        s_tvnImage = My.Resources.T_TreeviewIconTextLabel
                    Case clsAsset.enumFormat.asf_MindManagerStockIcon
                        s_tvnImage = My.Resources.T_TreeviewIconIcon
                        ' A stock icon with a value shows its own image. An empty value keeps the
                        ' generic icon.
                        If (s_AssetValue.Length > 0) Then
                            s_tvnImage = Utilities.f_StockIconURNtoFile(s_AssetValue)
                        End If
                End Select

            Case "ast_raw".ToUpper
                Dim o_VCOAsset As clsVCOAsset
                o_VCOAsset = Me.VCO.VCOAssets.GetItem(clsAsset.enumRole.asr_None, _
                                                         TriState.UseDefault, _
                                                         clsAsset.enumType.ast_None)
                If Not (o_VCOAsset Is Nothing) Then
                    ' The raw flag is read from this VCO's asset link, while Inheritable above is
                    ' read from the asset record itself.
                    If o_VCOAsset.Raw Then
                        s_tvnImage = My.Resources.T_TreeviewIconRaw1
                        s_tvnTip = My.Resources.T_colAssetRaw1
                    Else
                        s_tvnImage = My.Resources.T_TreeviewIconRaw0
                        s_tvnTip = My.Resources.T_colAssetRaw0
                    End If
                End If

        End Select
    End Sub

    ' ###################################################
    ' Method    : DiagnosticDump
    ' Purpose   : Returns diagnostic state of this object. 
    ' Parameters: sb_Dump (StringBuilder)
    ' Notes     : 
    ' ###################################################
    Friend Sub DiagnosticDump(ByRef sb_Dump As System.Text.StringBuilder)
        Dim s_Dump As String
        Dim i_SubNodeCount As Int32 = 0
        Dim s_ParentNode As String = "None"

        ' How many subnodes do we have?
        If (Me.HasParentNode) Then
            With Me.ParentNode
                s_ParentNode = .ID.ToString
            End With
        End If
        If (Me.HasSubNodes) Then
            With Me.SubNodes
                i_SubNodeCount = .Count
            End With
        End If

        ' Dump details of current node
        s_Dump = String.Format("clsVCOTreeNode ID={0} IsSortNode={1} ParentNode.ID={2} #SubNodes={3} ", _
                               i__NodeID.ToString(), _
                               Me.IsOrderingNode.ToString(), _
                               s_ParentNode, _
                               i_SubNodeCount.ToString())
        If (Me.IsOrderingNode) Then
            ' There is more to add
            Me.VCO.SQLSetOrderingSummary()
            s_Dump = s_Dump & String.Format("OrderingColumnName=<{0}> Value=<{1}>", Me.VCO.OrderingColumnName, Me.VCO.Summary)
        Else
            ' No more, complete the line (no comma yet!)
            s_Dump = s_Dump & Me.VCO.Summary
        End If
        ' The dump writes one line per node, parent before children, with no indentation. The
        ' hierarchy has to be read from ParentNode.ID.
        sb_Dump.AppendLine(s_Dump)

        If (Me.HasSubNodes) Then
            For Each e As KeyValuePair(Of Int32, clsVCOTreeNode) In Me.SubNodes
                e.Value.DiagnosticDump(sb_Dump)
            Next
        End If

    End Sub ' DiagnosticDump

#End Region

End Class
