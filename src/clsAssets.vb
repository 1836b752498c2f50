Friend Class clsAssets
    'tied to a particular data source (map or business topic source document)

    Private i__SourceDocID As Integer
    Private o__Assets As New Dictionary(Of Integer, clsAsset) 'in-memory asset database, keyed on type & value 


    Friend Sub New(ByVal i_SourceDocID As Integer)
        Me.i__SourceDocID = i_SourceDocID
    End Sub

    Friend Sub Destroy()
        For Each o_Asset As KeyValuePair(Of Integer, clsAsset) In Me.o__Assets
            o_Asset.Value.Destroy()
        Next
        Me.o__Assets.Clear()
        Me.o__Assets = Nothing
    End Sub

    Friend Function HasAsset(ByVal i_AssetID As Integer) As Boolean
        Return Me.o__Assets.ContainsKey(i_AssetID)
    End Function

    Default Friend ReadOnly Property Item(ByVal i_AssetID As Integer) As clsAsset
        Get
            Item = Nothing
            If Me.HasAsset(i_AssetID) Then
                Item = Me.o__Assets.Item(i_AssetID)
            End If
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal e_Type As clsAsset.enumType, ByVal e_Format As clsAsset.enumFormat, ByVal s_Value As String) As clsAsset
        Get
            Return Me.Item(Me.GetAssetID(e_Type, e_Format, s_Value))
        End Get
    End Property

    Friend Function HasAssets() As Boolean
        Return Me.o__Assets.Count > 0
    End Function

    Friend Function HasFormat(ByVal e_AssetFormat As clsAsset.enumFormat) As Boolean
        HasFormat = False
        For Each o_Asset As KeyValuePair(Of Integer, clsAsset) In Me.o__Assets
            If o_Asset.Value.Format = e_AssetFormat Then
                HasFormat = True
                Exit For
            End If
        Next 'For Each o_Asset As KeyValuePair(Of Integer, clsAsset) In Me.o__Assets
    End Function

    'asset collection properties
    Friend ReadOnly Property Assets() As Dictionary(Of Integer, clsAsset).ValueCollection
        Get
            Return Me.o__Assets.Values
        End Get
    End Property
    Friend ReadOnly Property Count() As Integer
        Get
            Count = Me.o__Assets.Count
        End Get
    End Property

    Friend Function AddAsset(ByVal e_Type As clsAsset.enumType, _
        ByVal b_Inheritable As Boolean, _
        ByVal b_IsDeployed As Boolean, _
        ByVal e_Format As clsAsset.enumFormat, _
        ByVal s_Value As String, _
        Optional ByVal s_Group As String = "", _
        Optional ByVal s_Name As String = "", _
        Optional ByVal s_Data1 As String = "", _
        Optional ByVal s_Data2 As String = "" _
        ) As Integer


        'output: value contains asset as the map iterator reads it, new contains resolved asset ready for deployment
        'asset is a decoded tag/project/context etc scanned from a raw MindManager source map
        'the scanner sub will have dealt with prefixes, the function caller should supply fully formatted values

        'this iterator buffers resolved and unresolved tags in side a semiresolved map which is then bonded to the source map
        'intended flow: unresolved tags in mindmanager map are scanned, resolved against this assets data model
        'and the equivalent mindmanager semiresolved map elements are formed/updated in memory and bonded/attached to the source ("soure") tag/map
        'then the source map is scanned for rules and source and semiresolved tags are flagged as inherited by rules

        'note the TpmAssets lookup constant has not yet been applied to asset words. 

        Dim i_AssetID As Integer = Me.GetAssetID(e_Type, e_Format, s_Value)
        Dim o_Asset As clsAsset = Me.Item(i_AssetID)
        If o_Asset Is Nothing Then 'we may encounter asset duplicates from multiple maps, or even how Documents
            Me.o__Assets.Add(i_AssetID, New clsAsset(i_AssetID, e_Type, b_Inheritable, e_Format, s_Value))
            o_Asset = Me.Item(i_AssetID)
        End If

        With o_Asset
            .Inheritable = b_Inheritable
            If .IsDeployed = False AndAlso b_IsDeployed = True Then
                .IsDeployed = True
            End If
            If s_Group.Trim.Length > 0 Then
                .Group = s_Group
            End If
            If s_Name.Trim.Length > 0 Then
                .Name = s_Name
            End If
            If s_Data1.Length > 0 Then
                .XData1 = s_Data1
            End If
            If s_Data2.Length > 0 Then
                .XData2 = s_Data2
            End If
            'log favourite tags and contacts
            If ConnectFunctions.o_G.Options.AccumulateAssets = True Then
                Select Case .Type
                    Case clsAsset.enumType.ast_Tag
                        If String.Compare(.Group, My.Resources.Resources.T_AssetNameContexts, True) = 0 Then
                            If ConnectFunctions.o_G.AssetDictionaries(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts) Then
                                ConnectFunctions.o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Contexts).Add(.Value)
                            End If
                        ElseIf String.Compare(.Group, My.Resources.Resources.T_AssetNameAreas, True) = 0 Then
                            If ConnectFunctions.o_G.AssetDictionaries(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas) Then
                                ConnectFunctions.o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Areas).Add(.Value)
                            End If
                        End If
                    Case clsAsset.enumType.ast_Contact
                        If ConnectFunctions.o_G.AssetDictionaries(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources) Then
                            ConnectFunctions.o_G.AssetDictionaries.Item(clsAssetDictionaries.enumAssetDictionaryType.adt_Resources).Add(.Value)
                        End If
                End Select
            End If
        End With

        Return i_AssetID

    End Function

    Friend Sub MergeFrom(ByVal o_RemoteAssets As clsAssets)
        For Each o_Asset As clsAsset In o_RemoteAssets.Assets
            Me.AddAsset(o_Asset.Type, o_Asset.Inheritable, o_Asset.IsDeployed, o_Asset.Format, o_Asset.Value, o_Asset.Group, o_Asset.Name, o_Asset.XData1, o_Asset.XData2)
        Next
    End Sub

    'internal use, but called by external class - ref only
    Friend Function GetAssetID(ByVal e_Type As clsAsset.enumType, ByVal e_Format As clsAsset.enumFormat, ByVal s_Value As String) As Integer
        Return (CInt(e_Type).ToString & CInt(e_Format).ToString & s_Value).ToUpper.GetHashCode 'matches a .NET string hash code regardless of case
    End Function

    Friend Function Dump() As String
        Dim sb_Dump As New System.Text.StringBuilder
        sb_Dump.AppendLine(String.Format("clsVCOAssets({0} items)", Me.Assets.Count))
        For Each o_Asset As clsAsset In Me.Assets
            o_Asset.Dump(sb_Dump)
        Next
        Return sb_Dump.ToString
    End Function

End Class
