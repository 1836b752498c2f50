''' <summary>
''' Enhanced set of Asset IDs and their roles - see notes on clsVCOAsset
''' </summary>
Friend Class clsVCOAssets
    ''' <summary>
    ''' Kept in insertion order. Every GetItem returns the first match, so earlier entries win.
    ''' </summary>
    Private o__VCOAssets As New Generic.List(Of clsVCOAsset)
    ''' <summary>
    ''' Shared with the owner, so Destroy only drops this reference.
    ''' </summary>
    Private o__Assets As clsAssets = Nothing

    Friend Sub New(ByVal o_Assets As clsAssets)
        o__Assets = o_Assets
    End Sub

    Friend Sub Destroy()
        o__Assets = Nothing
        o__VCOAssets.Clear()
        o__VCOAssets = Nothing
    End Sub

#Region "Standard interface"

    ''' <summary>
    ''' Only this getter recreates the list after Destroy, while the other members read the
    ''' field directly.
    ''' </summary>
    Friend ReadOnly Property Items As Generic.List(Of clsVCOAsset)
        Get
            If o__VCOAssets Is Nothing Then
                o__VCOAssets = New Generic.List(Of clsVCOAsset)
            End If
            Return o__VCOAssets
        End Get
    End Property

#Region "Deletion and visibility"

#End Region

    ''' <summary>
    ''' Tests for the presence of an asset by ID
    ''' </summary>
    ''' <param name="i_AssetID">Asset ID to test</param>
    ''' <returns>True if the Asset ID has been previously Added()</returns>
    Friend Function HasItem(ByVal i_AssetID As Integer) As Boolean
        Return GetItem(i_AssetID) IsNot Nothing
    End Function
    ''' <summary>
    ''' Tests for the presence of an asset by Role
    ''' </summary>
    ''' <param name="e_Role">Role to test for</param>
    ''' <returns>True if an asset matching the Role has been Added()</returns>
    Friend Function HasItem(ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As TriState) As Boolean
        Return GetItem(e_Role, b_Raw) IsNot Nothing
    End Function
    ''' <summary>
    ''' Returns the first Asset descriptor in the database matching the ID
    ''' </summary>
    ''' <param name="i_AssetID">Asset ID to locate in the database</param>
    ''' <returns>clsVCOAsset descriptor, or Nothing if not found</returns>
    Friend Function GetItem(ByVal i_AssetID As Integer) As clsVCOAsset
        GetItem = Nothing
        ' ID 0 is never found, matching the 0 that Add documents for failure.
        If i_AssetID <> 0 AndAlso o__VCOAssets.Count > 0 Then
            For Each o_VCOAsset In Me.Items
                If o_VCOAsset.ID = i_AssetID Then
                    Return o_VCOAsset
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns the first Asset descriptor in the database matching optional search criteria
    ''' </summary>
    ''' <param name="e_Role">Asset Role to match. Set to None to disable this search parameter.</param>
    ''' <returns>clsVCOAsset descriptor, or Nothing if not found</returns>
    Friend Function GetItem(ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As TriState) As clsVCOAsset
        GetItem = Nothing
        If o__VCOAssets.Count > 0 Then
            ' UseDefault switches the Raw test off. Otherwise Raw must equal the converted
            ' value.
            Dim b_Raw0 As Boolean = Utilities.f_TristateToBool(b_Raw)
            For Each o_VCOAsset In Me.Items
                If (e_Role = clsAsset.enumRole.asr_None Or o_VCOAsset.Role = e_Role) AndAlso
                    (b_Raw = TriState.UseDefault Or o_VCOAsset.Raw = b_Raw0) Then
                    Return o_VCOAsset
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns the first Asset descriptor in the database matching optional search criteria
    ''' </summary>
    ''' <param name="e_Role">Asset Role to match. Set to None to disable this search parameter.</param>
    ''' <param name="e_Type">Asset Type to match. Set to None to disable this search parameter.</param>
    ''' <returns>clsVCOAsset descriptor, or Nothing if not found</returns>
    Friend Function GetItem(ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As TriState, ByVal e_Type As clsAsset.enumType) As clsVCOAsset
        GetItem = Nothing
        If o__VCOAssets.Count > 0 Then
            Dim b_Raw0 As Boolean = Utilities.f_TristateToBool(b_Raw)
            Dim o_Asset As clsAsset = Nothing
            For Each o_VCOAsset In Me.Items
                If (e_Role = clsAsset.enumRole.asr_None Or o_VCOAsset.Role = e_Role) AndAlso
                    (b_Raw = TriState.UseDefault Or o_VCOAsset.Raw = b_Raw0) AndAlso
                    Me.o__Assets IsNot Nothing Then
                    o_Asset = Me.o__Assets.Item(o_VCOAsset.ID)
                    If o_Asset IsNot Nothing AndAlso (e_Type = clsAsset.enumType.ast_None Or e_Type = o_Asset.Type) Then
                        Return o_VCOAsset
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns a list of each Asset descriptor in the database matching optional search criteria
    ''' </summary>
    ''' <param name="o_VCOAssets">Initialised list to be filled with matching members of the database</param>
    ''' <param name="e_Role">Asset Role to match. Set to None to disable this search parameter.</param>
    ''' <returns>True if at least one matching member was found</returns>
    Friend Function GetList(ByRef o_VCOAssets As Generic.List(Of clsVCOAsset), ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As TriState) As Boolean
        Dim b_Return As Boolean = False
        Dim b_Raw0 As Boolean = Utilities.f_TristateToBool(b_Raw)

        ' The caller's list is emptied first, even when nothing matches. Passing Nothing turns
        ' this into an existence test that stops at the first match.
        If o_VCOAssets IsNot Nothing Then
            o_VCOAssets.Clear()
        End If

        If o__VCOAssets.Count > 0 Then
            For Each o_VCOAsset In Me.Items
                If (e_Role = clsAsset.enumRole.asr_None Or e_Role = o_VCOAsset.Role) AndAlso
                    (b_Raw = TriState.UseDefault Or b_Raw0 = o_VCOAsset.Raw) Then
                    b_Return = True
                    If o_VCOAssets Is Nothing Then
                        Exit For
                    End If
                    o_VCOAssets.Add(o_VCOAsset)
                End If
            Next
        End If
        Return b_Return
    End Function
    ''' <summary>
    ''' Returns a list of each Asset descriptor in the database matching optional search criteria
    ''' </summary>
    ''' <param name="o_VCOAssets">Initialised list to be filled with matching members of the database</param>
    ''' <param name="e_Role">Asset Role to match. Set to None to disable this search parameter.</param>
    ''' <param name="e_Type">Asset Type to match. Set to None to disable this search parameter.</param>
    ''' <param name="e_Format">Asset Format to match. Set to None to disable this search parameter.</param>
    ''' <param name="b_Inheritable">Asset Inheritable status to match. Set to UseDefault to disable this search parameter.</param>
    ''' <returns>True if at least one matching member was found</returns>
    Friend Function GetList(ByRef o_VCOAssets As Generic.List(Of clsVCOAsset),
                            ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As TriState,
                            ByVal e_Type As clsAsset.enumType,
                            Optional ByVal e_Format As clsAsset.enumFormat = clsAsset.enumFormat.asf_None,
                            Optional ByVal b_Inheritable As TriState = TriState.UseDefault) As Boolean
        Dim b_Return As Boolean = False
        Dim b_Raw0 As Boolean = Utilities.f_TristateToBool(b_Raw)
        ' UseDefault switches the Inheritable test off, as it does for Raw.
        Dim b_Inheritable0 As Boolean = Utilities.f_TristateToBool(b_Inheritable)

        Dim o_Asset As clsAsset = Nothing

        ' As in the other overload, a given list is cleared first and Nothing makes this an
        ' existence test.
        If o_VCOAssets IsNot Nothing Then
            o_VCOAssets.Clear()
        End If

        If o__VCOAssets.Count > 0 Then
            For Each o_VCOAsset In Me.Items
                If (e_Role = clsAsset.enumRole.asr_None Or e_Role = o_VCOAsset.Role) AndAlso
                    (b_Raw = TriState.UseDefault Or b_Raw0 = o_VCOAsset.Raw) AndAlso
                    Me.o__Assets IsNot Nothing Then
                    o_Asset = Me.o__Assets.Item(o_VCOAsset.ID)
                    If o_Asset IsNot Nothing AndAlso
                        (e_Type = clsAsset.enumType.ast_None Or e_Type = o_Asset.Type) AndAlso
                        (e_Format = clsAsset.enumFormat.asf_None Or e_Format = o_Asset.Format) AndAlso
                        (b_Inheritable = TriState.UseDefault Or b_Inheritable0 = o_Asset.Inheritable) Then
                        b_Return = True
                        If o_VCOAssets Is Nothing Then
                            Exit For
                        End If
                        o_VCOAssets.Add(o_VCOAsset)
                    End If
                End If
            Next
        End If
        Return b_Return
    End Function
    ''' <summary>
    ''' (Convenience function for adding a new asset)
    ''' Adds a new raw asset value to the list and ensures the underlying data is stored
    ''' </summary>
    ''' <param name="e_Role">Asset Role</param>
    ''' <param name="e_Type">Asset Type</param>
    ''' <param name="e_Format">Asset Format</param>
    ''' <param name="b_Inheritable">Asset Inheritable status</param>
    ''' <param name="s_Value">Asset Value</param>
    ''' <param name="s_Group">Asset Group</param>
    ''' <param name="s_Name">Asset Name</param>
    ''' <param name="s_Data1">Asset Data1</param>
    ''' <param name="s_Data2">Asset Data2</param>
    ''' <returns>AssetID number (primary key) as an integer. 0 = Error.</returns>
    Friend Function Add(ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As Boolean,
                             ByVal e_Type As clsAsset.enumType, ByVal e_Format As clsAsset.enumFormat, ByVal b_Inheritable As Boolean,
                             ByVal s_Value As String,
                             Optional ByVal s_Group As String = "",
                             Optional ByVal s_Name As String = "",
                             Optional ByVal s_Data1 As String = "",
                             Optional ByVal s_Data2 As String = "") As Integer
        ' With no shared asset set nothing is stored and 0 is returned.
        Dim i_AssetID As Integer = 0
        If o__Assets IsNot Nothing Then
            i_AssetID = o__Assets.AddAsset(e_Type, b_Inheritable, True, e_Format, s_Value, s_Group, s_Name, s_Data1, s_Data2)
            Call Add(i_AssetID, e_Role, b_Raw)
        End If
        Return i_AssetID
    End Function
    ''' <summary>
    ''' Add a previously established Asset ID to the set. This usually means the AssetID will make use of the specified Role and Raw Status
    ''' </summary>
    ''' <param name="i_AssetID">ID of an asset (primary key) appearing in the asset database table of the Results Manager database</param>
    ''' <param name="e_Role">Bucket in which the ID is to be stored</param>
    ''' <returns>AssetID number (primary key) as an integer. 0 = Error.</returns>
    Friend Function Add(ByVal i_AssetID As Integer, ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As Boolean) As Integer
        ' Duplicates are judged on ID and Role only, so adding the same pair with another Raw
        ' value keeps the first entry unchanged. The ID is returned whether or not it was
        ' added, and 0 is not rejected.
        Dim b_Found As Boolean = False
        For Each o_VCOAsset In Me.Items
            If o_VCOAsset.ID = i_AssetID And o_VCOAsset.Role = e_Role Then
                b_Found = True
                Exit For
            End If
        Next
        If b_Found = False Then
            Call Items.Add(New clsVCOAsset(i_AssetID, e_Role, b_Raw))
        End If
        Return i_AssetID
    End Function

#End Region

#Region "Specifically typed functions"

#End Region

    ''' <summary>
    ''' Default property, used as obj(role, raw) = id. Get returns 0 when nothing matches. Set
    ''' ignores 0, so it cannot clear an entry. Otherwise it replaces the ID of the first match
    ''' in place, keeping its Role and Raw, and adds a new entry only when none matches.
    ''' Example: with (5, main) then (7, planned), setting obj(asr_None, UseDefault) = 9 turns
    ''' the first entry into (9, main).
    ''' </summary>
    Default Friend Property Item(ByVal e_Role As clsAsset.enumRole, ByVal b_Raw As TriState) As Integer
        Get
            Item = 0
            Dim o_VCOAsset As clsVCOAsset = Me.GetItem(e_Role, b_Raw)
            If o_VCOAsset IsNot Nothing Then
                Item = o_VCOAsset.ID
            End If
        End Get
        Set(value As Integer)
            If value <> 0 Then
                Dim o_VCOAsset As clsVCOAsset = Me.GetItem(e_Role, b_Raw)
                If o_VCOAsset IsNot Nothing Then
                    o_VCOAsset.ID = value
                Else
                    Me.Add(value, e_Role, Utilities.f_TristateToBool(b_Raw))
                End If
            End If
        End Set
    End Property

End Class
