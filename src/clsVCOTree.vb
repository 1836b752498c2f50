''' <summary>
''' Exists only to back VCOTree objects
''' </summary>
Friend Class clsVCOTree

    ''' <summary>
    ''' Counter behind f_NextNodeID, shared by the root, grouping and leaf nodes, so each node built
    ''' by the constructor gets a distinct ID; starting at 0 with a pre-increment means the root
    ''' gets 1.
    ''' </summary>
    Private i__NextNodeID As Integer = 0

    ''' <summary>
    ''' Filled by f_ParseOrderbyClause with the accepted upper-case column names; the constructor
    ''' looks up a reader ordinal for each of the first i_OrderingDepth entries, so its length must
    ''' match the returned count.
    ''' </summary>
    Private s__OrderColumnNames As String()
    ''' <summary>
    ''' Keyed by vco_pk, with one clsVCO per key. A record that appears on several rows under
    ''' different grouping branches is one shared object, re-imported on each row.
    ''' </summary>
    Private o__LeafVCOs As New Generic.Dictionary(Of Integer, clsVCO)
    ''' <summary>
    ''' Asset set owned by this tree. It is created empty in the constructor, merged from the
    ''' reference assets and released in Destroy.
    ''' </summary>
    Private o__Assets As clsAssets = Nothing
    Private o__RootNode As clsVCOTreeNode = Nothing
    Private s__TitleText As String = String.Empty
    Private i__TitleColour As Integer

    Private s__QueryDocument As String = String.Empty
    Private s__QueryGuid As String = String.Empty

    ''' <summary>
    ''' Builds the tree in a single pass over the reader. The ORDER BY columns become nested
    ''' grouping levels under the root, and each row with a non-zero vco_pk adds a leaf under its
    ''' deepest grouping node. Exceptions go to p_HandleError and are not rethrown, so a failure can
    ''' leave a partly built tree.
    ''' </summary>
    Friend Sub New(ByRef o_DataReader As Data.SQLite.SQLiteDataReader,
                   ByVal s_WhereClause As String, ByVal s_OrderbyClause As String,
                   ByVal o_ReferenceAssets As clsAssets)
        Try
            o__Assets = New clsAssets(0)
            If o_ReferenceAssets IsNot Nothing Then
                o__Assets.MergeFrom(o_ReferenceAssets)
            End If
            o__RootNode = New clsVCOTreeNode(f_NextNodeID, Nothing, Nothing, o__Assets)
            o__RootNode.VCO.IsOrderingColumn = True

            If o_DataReader.HasRows Then
                Dim i_FieldCount As Integer = o_DataReader.FieldCount
                If i_FieldCount > 0 Then
                    Dim i_VCOID As Integer
                    Dim o_VCO As clsVCO
                    Dim b_Visible As Boolean

                    Dim s_ColumnNames As String() = New String(i_FieldCount - 1) {}
                    For i As Integer = 0 To i_FieldCount - 1
                        s_ColumnNames(i) = o_DataReader.GetName(i)
                    Next

                    ' When the WHERE clause mentions ast_ columns, a row's node is visible only if
                    ' ast_id equals ast_idm; otherwise every node is visible.
                    Dim b_HasAstColumns As Boolean = f_ParseWhereClause(s_WhereClause)
                    Dim i_OrderingDepth As Integer = f_ParseOrderbyClause(s_OrderbyClause)
                    Dim i_OrderingColumnIndexes As Integer() = New Integer() {}
                    Dim o_OrderingNodes As clsVCOTreeNode() = New clsVCOTreeNode() {}
                    ' Level arrays are sized to the ORDER BY depth. A name that the reader cannot
                    ' resolve makes GetOrdinal throw, which ends the build in the catch block.
                    If i_OrderingDepth > 0 Then
                        o_OrderingNodes = New clsVCOTreeNode(i_OrderingDepth - 1) {}
                        i_OrderingColumnIndexes = New Integer(i_OrderingDepth - 1) {}
                        For i As Integer = 0 To i_OrderingDepth - 1
                            o_OrderingNodes(i) = Nothing
                            i_OrderingColumnIndexes(i) = o_DataReader.GetOrdinal(s__OrderColumnNames(i))
                        Next
                    End If

                    Dim o_CurrentNode As clsVCOTreeNode = Nothing
                    ' o_OrderingNodes holds the open group node at each level from the previous
                    ' row. Example with two levels: if level 0 still validates but level 1
                    ' differs, level 0 is reused. A new level-1 node is then created beneath it,
                    ' and any deeper slots are cleared so they are rebuilt under the new branch.
                    Do While o_DataReader.Read
                        o_CurrentNode = o__RootNode
                        If i_OrderingDepth > 0 Then
                            For i As Integer = 0 To i_OrderingDepth - 1
                                ' A row whose value no longer validates against the open node at
                                ' this level drops that node. The branch below then starts a new
                                ' sibling under the current node.
                                If o_OrderingNodes(i) IsNot Nothing Then
                                    If o_OrderingNodes(i).VCO.SQLValidateField(o_DataReader, s_ColumnNames, i_OrderingColumnIndexes(i)) Then
                                        o_CurrentNode = o_OrderingNodes(i)
                                    Else
                                        o_OrderingNodes(i) = Nothing
                                    End If
                                End If
                                If o_OrderingNodes(i) Is Nothing Then
                                    o_OrderingNodes(i) = o_CurrentNode.AddSubNode(f_NextNodeID(), Nothing)
                                    o_OrderingNodes(i).VCO.SQLImport(o_DataReader, s_ColumnNames, i_OrderingColumnIndexes(i))
                                    o_OrderingNodes(i).Visible = Not b_HasAstColumns OrElse f_ReadInt32Column(o_DataReader, "ast_id") = f_ReadInt32Column(o_DataReader, "ast_idm")
                                    o_CurrentNode = o_OrderingNodes(i)
                                    For k As Integer = i + 1 To i_OrderingDepth - 1
                                        o_OrderingNodes(k) = Nothing
                                    Next
                                End If
                            Next
                        End If
                        ' A null vco_pk reads as 0, and such a row adds grouping nodes only, with
                        ' no leaf.
                        i_VCOID = f_ReadInt32Column(o_DataReader, "vco_pk")
                        If i_VCOID <> 0 Then
                            If o__LeafVCOs.ContainsKey(i_VCOID) = False Then
                                o__LeafVCOs.Add(i_VCOID, New clsVCO(Nothing, o__Assets))
                            End If
                            o_VCO = o__LeafVCOs(i_VCOID)
                            ' N_NoIndex is passed instead of a column index. The same clsVCO is
                            ' imported again on each row that carries its key.
                            o_VCO.SQLImport(o_DataReader, s_ColumnNames, N_NoIndex)
                            b_Visible = Not b_HasAstColumns OrElse f_ReadInt32Column(o_DataReader, "ast_id") = f_ReadInt32Column(o_DataReader, "ast_idm")
                            ' Each VCO gets at most one child node per parent. A repeat row under
                            ' the same parent only updates that node's Visible flag, so the last
                            ' row's ast_id/ast_idm comparison wins.
                            If o_CurrentNode.HasSubNodeVCO(o_VCO) = False Then
                                o_CurrentNode = o_CurrentNode.AddSubNode(f_NextNodeID(), o_VCO)
                                o_CurrentNode.Visible = b_Visible
                            Else
                                If o_CurrentNode.Item(o_VCO) IsNot Nothing Then
                                    o_CurrentNode.Item(o_VCO).Visible = b_Visible
                                End If
                            End If
                        End If
                    Loop
                    ' Local references are cleared once reading ends; the tree keeps its nodes
                    ' through o__RootNode.
                    Dim o_Root As clsVCOTreeNode = RootNode
                    o_CurrentNode = Nothing
                    o_VCO = Nothing
                    For i As Integer = 0 To i_OrderingDepth - 1
                        o_OrderingNodes(i) = Nothing
                    Next
                End If
            End If
            ' Runs even when the reader had no rows, so the root alone is still validated.
            o__RootNode.ValidateVisible()

        Catch ex As Exception
            Call p_HandleError("In clsVCOTree.New()", "Exception", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns i_DefaultValue, 0 unless given, for a database null. In the visibility test, both
    ''' ast_id and ast_idm null read as 0 = 0, so the node counts as visible.
    ''' </summary>
    Private Function f_ReadInt32Column(ByRef o_DataReader As Data.SQLite.SQLiteDataReader, ByVal s_ColumnName As String, Optional ByVal i_DefaultValue As Integer = 0) As Integer
        f_ReadInt32Column = i_DefaultValue
        Dim i As Integer = o_DataReader.GetOrdinal(s_ColumnName)
        If o_DataReader.IsDBNull(i) = False Then
            f_ReadInt32Column = o_DataReader.GetInt32(i)
        End If
    End Function

    ''' <summary>
    ''' Releases the node tree first, then the leaf VCOs, and the asset set they were created with
    ''' last.
    ''' </summary>
    Friend Sub Destroy()
        Call o__RootNode.Destroy()
        o__RootNode = Nothing
        For Each kvp In o__LeafVCOs
            kvp.Value.Destroy()
        Next
        o__LeafVCOs.Clear()
        o__LeafVCOs = Nothing
        Call o__Assets.Destroy()
        o__Assets = Nothing
    End Sub

#Region "Public Properties"

    Friend Property TitleText As String
        Get
            Return s__TitleText
        End Get
        Set(value As String)
            s__TitleText = value
        End Set
    End Property
    Friend Property TitleColour As Integer
        Get
            Return i__TitleColour
        End Get
        Set(value As Integer)
            i__TitleColour = value
        End Set
    End Property
    ''' <summary>
    ''' XML storage for the SQL query which was used to obtain the data displayed in the view for this Tree - can be used/reuse and nested by Levels in the Query
    ''' </summary>
    Friend Property QueryDocument As String
        Get
            Return s__QueryDocument
        End Get
        Set(value As String)
            s__QueryDocument = value
        End Set
    End Property
    ''' <summary>
    ''' GUID used by the embedded SQL query to identify the owner of this instance
    ''' </summary>
    Friend Property QueryGuid As String
        Get
            Return s__QueryGuid
        End Get
        Set(value As String)
            s__QueryGuid = value
        End Set
    End Property

    Friend ReadOnly Property RootNode As clsVCOTreeNode
        Get
            Return o__RootNode
        End Get
    End Property

    Friend ReadOnly Property LeafCount As Integer
        Get
            Return o__LeafVCOs.Count
        End Get
    End Property

    ''' <summary>
    ''' Pre-increments, so IDs start at 1 and are never reused within one tree.
    ''' </summary>
    Private Function f_NextNodeID() As Integer
        i__NextNodeID = i__NextNodeID + 1
        Return i__NextNodeID
    End Function

#End Region

    ''' <summary>
    ''' Case-sensitive substring test on the whole clause text, not a parsed column check.
    ''' </summary>
    Friend Function f_ParseWhereClause(ByVal s_WhereClause As String) As Boolean
        Return s_WhereClause.Contains("ast_")
    End Function
    ''' <summary>
    ''' Validates and prepares the contents of (ByRef s_OrderbyClause)
    ''' </summary>
    ''' <param name="s_OrderbyClause">(ByRef) ORDER BY clause from the SQL string</param>
    ''' <returns>Number of fields in the ORDER BY clause</returns>
    Friend Function f_ParseOrderbyClause(ByRef s_OrderbyClause As String) As Integer
        s__OrderColumnNames = New String() {}
        Dim i_Return As Integer = 0

        ' A leading bracket means everything up to the first closing bracket is kept. Without it,
        ' the text is cut at the first semicolon, but only when the semicolon is not the first
        ' character.
        If s_OrderbyClause.StartsWith("(") Then
            'Strip out the enclosing brackets
            s_OrderbyClause = s_OrderbyClause.Substring("(".Length).Trim

            Dim i As Integer = s_OrderbyClause.IndexOf(")")
            If i > 0 Then
                s_OrderbyClause = s_OrderbyClause.Substring(0, i).Trim
            End If
        Else
            Dim i As Integer = s_OrderbyClause.IndexOf(";")
            If i > 0 Then
                s_OrderbyClause = s_OrderbyClause.Substring(0, i).Trim
            End If
        End If

        ' Scanning stops at the first column that fails the checks, so later valid columns are
        ' dropped. An empty clause splits into one empty string, which reaches Case Else and
        ' returns 0.
        Dim as_Columns As String() = s_OrderbyClause.Split(","c)
        s_OrderbyClause = String.Empty
        For i As Integer = 0 To as_Columns.Length - 1
            Dim s As String = as_Columns(i).Trim
            ' The asc/desc suffix is matched case-insensitively, but sort direction is discarded
            ' and does not reach the tree.
            If s.EndsWith(" asc", StringComparison.CurrentCultureIgnoreCase) Then
                s = s.Substring(0, s.Length - " asc".Length).Trim
            ElseIf s.EndsWith(" desc", StringComparison.CurrentCultureIgnoreCase) Then
                s = s.Substring(0, s.Length - " desc".Length).Trim
            End If
            ' Only names written entirely in upper case pass. "vco_project" fails this test and
            ' ends the scan, while "VCO_PROJECT" is then checked against the fixed whitelist
            ' below.
            If s = s.ToUpper Then
                'Safety check - only returns SQL-safe strings
                Select Case s
                    Case "vco_type".ToUpper,
                         "vco_readonly".ToUpper,
                         "vco_project".ToUpper,
                         "vco_subproject".ToUpper,
                         "vco_percent".ToUpper,
                         "vco_priority".ToUpper,
                         "vco_priority_raw".ToUpper,
                         "vco_dtstart".ToUpper,
                         "vco_dtstart_raw".ToUpper,
                         "vco_dtend".ToUpper,
                         "vco_dtend_raw".ToUpper,
                         "vco_rt_period".ToUpper,
                         "vco_rt_interval".ToUpper,
                         "vco_committed".ToUpper,
                         "vco_committed_raw".ToUpper,
                         "vco_deadline".ToUpper,
                         "vco_nextaction".ToUpper,
                         "sd_id".ToUpper,
                         "sd_name".ToUpper,
                         "sd_path".ToUpper,
                         "sd_type".ToUpper,
                         "ast_type".ToUpper,
                         "ast_inherit".ToUpper,
                         "ast_format".ToUpper,
                         "ast_group".ToUpper,
                         "ast_name".ToUpper,
                         "ast_value".ToUpper,
                         "ast_role".ToUpper,
                         "ast_raw".ToUpper
                        If s_OrderbyClause.Length > 0 Then
                            s_OrderbyClause = s_OrderbyClause & ","
                        End If
                        s_OrderbyClause = s_OrderbyClause & s
                        i_Return = i_Return + 1

                    Case Else
                        Exit For
                End Select
            Else
                Exit For
            End If
        Next

        ' Left as an empty array when nothing was accepted, so the constructor builds no grouping
        ' levels.
        If s_OrderbyClause.Length > 0 Then
            s__OrderColumnNames = s_OrderbyClause.Split(","c)
        End If
        Return i_Return
    End Function

    Friend Sub RenderToTopics(ByVal m_ParentTopic As Mindjet.MindManager.Interop.Topic, ByVal e_DashSelector As Utilities.enumDashDestination)
        ' The root is left out of the rendered topics only for the dde_ThisMapNoRoot destination.
        Call RootNode.RenderToTopicAPI(m_ParentTopic, e_DashSelector = Utilities.enumDashDestination.dde_ThisMapNoRoot)
    End Sub

    Friend Sub RenderToTreeview(ByVal s_QueryTitle As String, ByVal o_TreeView As TreeView)
        ' Passes this tree and the target control to the root node's renderer.
        Call RootNode.RenderToTreeview(Me, o_TreeView, Nothing)
    End Sub

    Friend Sub DiagnosticDump(ByVal sb_Dump As Text.StringBuilder)
        Call RootNode.DiagnosticDump(sb_Dump)
    End Sub

End Class
