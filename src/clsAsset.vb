''' <summary>
''' Holds one asset record: an ID, type, format and value fixed at construction, plus changeable
''' inheritability, group, name and two extra data strings that start empty. IsDeployed is a one-way
''' flag that the setter can turn on but never off. Dump writes every field onto one line of a
''' caller's StringBuilder and shortens long extra data through f_DumpData.
''' </summary>
Friend Class clsAsset
    Friend Const T_ActivityPartnerPrefix As String = "@"
    Friend Const T_InheritBlockedPostfix As String = "*"

    ''' <summary>
    ''' Members are offset from 100, so non-zero values fall between 110 and 140. This keeps them
    ''' apart from enumFormat (901 to 940) and enumRole (200 to 204, 220 to 223), and each enum uses
    ''' zero for none.
    ''' </summary>
    Friend Enum enumType As Integer
        ast_None = 0
        ast_Tag = 100 + 10
        ast_Contact = 100 + 20
        ast_Hyperlink = 100 + 30
        ast_Query = 100 + 40
    End Enum

    Friend Enum enumFormat As Integer
        asf_None = 0
        asf_MindManagerPriority = 900 + 1
        asf_MindManagerProgress = 900 + 2
        asf_MindManagerStockIcon = 900 + 10
        asf_MindManagerCustomIcon = 900 + 11
        asf_MindManagerTextLabel = 900 + 12
        asf_MindManagerFillColour = 900 + 13
        asf_MindManagerFontColour = 900 + 14
        asf_MindManagerResource = 900 + 20
        asf_MindManagerHyperlink = 900 + 30
        asf_MindManagerBusinessTopic = 900 + 40
    End Enum

    ''' <summary>
    ''' Two subgroups each count up from a base, 200 and 220. A new member in the first group must
    ''' stay below 220 (205 to 219 are free) so it does not collide with the activity group.
    ''' </summary>
    Friend Enum enumRole As Integer 'response values
        asr_None = 0
        asr_Unresolved = 200
        asr_NoInherit = asr_Unresolved + 1
        asr_InheritBlocked = asr_Unresolved + 2
        asr_Inherit = asr_Unresolved + 3
        asr_InheritAdd = asr_Unresolved + 4
        asr_ActivityPartner = 220
        asr_ActivityOwner = asr_ActivityPartner + 1
        asr_ActivityProvider = asr_ActivityPartner + 2
        asr_ActivityManager = asr_ActivityPartner + 3
    End Enum

    Private i__ID As Integer 'hash code
    Private e__Type As enumType
    Private b__Inheritable As Boolean
    Private e__Format As enumFormat
    Private s__Value As String
    ''' <summary>
    ''' The extra data strings default to empty rather than Nothing because HasXData1, HasXData2 and
    ''' f_DumpData read their Length. Callers must not assign Nothing through the setters.
    ''' </summary>
    Private b__IsDeployed As Boolean = False
    Private s__Group As String = String.Empty
    Private s__Name As String = String.Empty
    Private s__XData1 As String = String.Empty
    Private s__XData2 As String = String.Empty
    ''' <summary>
    ''' ID, Type, Format and Value have no setters, so the values passed here stay for the object's
    ''' whole life.
    ''' </summary>
    Friend Sub New(ByVal i_ID As Integer, ByVal e_Type As enumType, ByVal b_Inheritable As Boolean, ByVal e_Format As enumFormat, ByVal s_Value As String)
        Me.i__ID = i_ID
        Me.e__Type = e_Type
        Me.b__Inheritable = b_Inheritable
        Me.e__Format = e_Format
        Me.s__Value = s_Value
    End Sub 'new

    'public methods
    Friend Sub Destroy()
    End Sub 'destroy

    'public properties
    Friend ReadOnly Property ID() As Integer 'hash code
        Get
            Return Me.i__ID
        End Get
    End Property
    Friend ReadOnly Property Type() As enumType
        Get
            Return Me.e__Type
        End Get
    End Property
    Friend Property Inheritable() As Boolean
        Get
            Return Me.b__Inheritable
        End Get
        Set(ByVal value As Boolean)
            Me.b__Inheritable = value
        End Set
    End Property
    Friend ReadOnly Property Format() As enumFormat
        Get
            Return Me.e__Format
        End Get
    End Property
    Friend ReadOnly Property Value() As String
        Get
            Return Me.s__Value
        End Get
    End Property
    Friend Property IsDeployed() As Boolean
        Get
            Return Me.b__IsDeployed
        End Get
        Set(ByVal value As Boolean)
            ' Assigning False is ignored. Once an asset is marked deployed it stays deployed, and
            ' only a new instance starts undeployed.
            If value = True Then
                Me.b__IsDeployed = True
            End If
        End Set
    End Property

    Friend Property Group() As String
        Get
            Return Me.s__Group
        End Get
        Set(ByVal value As String)
            Me.s__Group = value
        End Set
    End Property
    Friend Property Name() As String
        Get
            Return Me.s__Name
        End Get
        Set(ByVal value As String)
            Me.s__Name = value
        End Set
    End Property
    Friend ReadOnly Property HasXData1() As Boolean
        Get
            ' Any non-empty string counts, including one made only of spaces.
            Return Me.s__XData1.Length > 0
        End Get
    End Property
    Friend Property XData1() As String
        Get
            Return Me.s__XData1
        End Get
        Set(ByVal value As String)
            Me.s__XData1 = value
        End Set
    End Property
    Friend ReadOnly Property HasXData2() As Boolean
        Get
            Return Me.s__XData2.Length > 0
        End Get
    End Property
    Friend Property XData2() As String
        Get
            Return Me.s__XData2
        End Get
        Set(ByVal value As String)
            Me.s__XData2 = value
        End Set
    End Property


    'public methods
    Friend Sub Dump(ByRef sb_Dump As Text.StringBuilder)
        ' Enum values print as member names, for example ast_Tag or asf_None, rather than their
        ' numbers.
        sb_Dump.AppendLine(String.Format("ID:{0} Type:{1} IsDeployed:{2} Format:{3} Group:{4} Name:{5} Value:{6} Data1:{7} Data2:{8}", Me.ID.ToString, Me.Type.ToString, Me.IsDeployed.ToString, Me.Format.ToString, Me.Group, Me.Name, Me.Value, Me.f_DumpData(Me.XData1), Me.f_DumpData(Me.XData2)))
    End Sub

    'private methods
    Private Function f_DumpData(ByRef s_Data As String) As String
        ' A value of up to 10 characters prints in full. A 12-character value "abcdefghijkl"
        ' becomes "12 chars abcdef...": the length followed by the first six characters.
        If s_Data.Length <= 10 Then
            f_DumpData = s_Data
        Else
            f_DumpData = String.Format("{0} chars {1}...", s_Data.Length.ToString, s_Data.Substring(0, 6))
        End If
    End Function

End Class
