''' <summary>
''' Holds a value and a trimmed caption for a list entry and builds the text shown for it. The
''' constructor also stores a copy of the value cut to 40 characters, which DisplayText uses when
''' both parts are present.
''' </summary>
Public Class clsSQLCBOItem

    Private s__Title As String
    Private s__Value As String
    Private s__ValueShort As String
    Private Const N_ValueShort As Integer = 40

    Public Sub New(ByVal s_Value As String, ByVal s_Caption As String)

        s__Title = s_Caption.Trim
        s__Value = s_Value

        ' A 50-character value keeps its first 40 characters followed by "...".
        If s_Value.Length <= N_ValueShort Then
            s__ValueShort = s__Value
        Else
            s__ValueShort = String.Format("{0}...", s__Value.Substring(0, N_ValueShort))
        End If

    End Sub

    Public Property ValueText As String
        Get
            Return s__Value
        End Get
        Set(value As String)
            s__Value = value
        End Set
    End Property

    Public Property DisplayText As String
        Get
            ' With both value and caption empty, the last branch returns ": ".
            If s__Value.Length > 0 And s__Title.Length = 0 Then
                Return s__Value
            ElseIf s__Value.Length = 0 And s__Title.Length > 0 Then
                Return String.Format("--- {0} ---", s__Title)
            Else
                Return String.Format("{0}: {1}", s__Title, s__ValueShort)
            End If
        End Get
        Set(value As String)

        End Set
    End Property

End Class
