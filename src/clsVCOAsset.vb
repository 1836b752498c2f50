''' <summary>
''' Enhanced asset descriptor - holds the ID of a referred asset in or from clsAssets, and retains a role descriptor (main, planned, resource, etc.)
''' </summary>
''' <remarks>
''' Extends the original object to also store Raw matching status
''' </remarks>
Friend Class clsVCOAsset
    ''' <summary>
    ''' The pair of ID and Role identifies an entry in clsVCOAssets, and Raw is kept from the
    ''' first Add of that pair.
    ''' </summary>
    Private i__AssetID As Integer
    ''' <summary>
    ''' asr_None is the wildcard in searches, so an entry stored with it is found only by
    ''' searches that pass asr_None.
    ''' </summary>
    Private e__AssetRole As clsAsset.enumRole = clsAsset.enumRole.asr_None
    Private b__Raw As Boolean = False

    Friend Sub New(ByVal i_AssetID As Integer, ByVal e_AssetRole As clsAsset.enumRole, ByVal b_Raw As Boolean)
        i__AssetID = i_AssetID
        e__AssetRole = e_AssetRole
        b__Raw = b_Raw
    End Sub

    Friend Sub Destroy()
        ' There are no objects to destroy
    End Sub

    ''' <summary>
    ''' Setting ID here skips the ID and Role duplicate check done in clsVCOAssets.Add.
    ''' </summary>
    Friend Property ID As Integer
        Get
            Return i__AssetID
        End Get
        Set(value As Integer)
            i__AssetID = value
        End Set
    End Property
    Friend Property Role As clsAsset.enumRole
        Get
            Return e__AssetRole
        End Get
        Set(value As clsAsset.enumRole)
            e__AssetRole = value
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether this is a raw asset or a key
    ''' </summary>
    Friend Property Raw As Boolean
        Get
            Return b__Raw
        End Get
        Set(value As Boolean)
            b__Raw = value
        End Set
    End Property

End Class
