' Edits a clsAssetDictionary as plain text, one name per line. Assigning AssetDictionary loads the
' sorted names into txtNames and snapshots that text and the AccumulateAssets option as a
' baseline. f_HasUnsavedChanges compares the controls against that baseline. Save writes only when
' something differs, then marks the form clean. Every other way of closing passes through
' FormClosing, which offers to save, discard or stay open.
Option Strict On
Option Explicit On 

Imports Microsoft.VisualBasic.ControlChars

Friend Class frmAssetDictionaryEditor

    Private o__AssetDictionary As clsAssetDictionary = Nothing
    Private s__NamesText As String = String.Empty
    Private b__AccumulateAssets As Boolean = False
    ''' <summary>
    ''' True or False forces the change-detection answer; UseDefault means compare the controls with
    ''' the baseline.
    ''' </summary>
    Private b__HasUnsavedChanges As TriState = TriState.UseDefault

    Friend Property AssetDictionary() As clsAssetDictionary
        Get
            Return o__AssetDictionary
        End Get
        Set(ByVal value As clsAssetDictionary)
            ' Reassigning the same instance keeps any edits and the baseline as they are.
            If value Is o__AssetDictionary Then Return

            If value Is Nothing Then
                txtNames.Text = String.Empty
            Else
                Me.Text = String.Format("{0} Dictionary", value.Caption)
                Dim o_Names As List(Of String) = New List(Of String)
                o_Names.AddRange(value.Names.ToArray)
                o_Names.Sort()
                txtNames.Text = Join(o_Names.ToArray, CrLf)
                txtNames.SelectionStart = 0
                txtNames.SelectionLength = 0
            End If

            ' The baseline is taken after the text is built, so freshly loaded content never
            ' counts as a change.
            s__NamesText = txtNames.Text
            b__AccumulateAssets = o_G.Options.AccumulateAssets
            chkAccumulateAssets.Checked = b__AccumulateAssets
            o__AssetDictionary = value
        End Set
    End Property

    ''' <summary>
    ''' Fills o_Names with the non-blank lines of txtNames, each trimmed, and returns True only if
    ''' at least one was found. For example, "b" &amp; CrLf &amp; CrLf &amp; " a " yields "b" and
    ''' "a". The list is cleared first, so the caller's contents are lost.
    ''' </summary>
    Private Function f_GetNames(ByRef o_Names As List(Of String)) As Boolean

        Dim s_Temp As String = txtNames.Text.Trim
        f_GetNames = False
        o_Names.Clear()

        If s_Temp.Length > 0 Then
            s_Temp = s_Temp.Replace(CrLf, LF)
            Dim s_Items() As String = txtNames.Text.Split(LF)
            For Each s_Item As String In s_Items
                s_Item = s_Item.Trim
                If s_Item.Length > 0 Then
                    o_Names.Add(s_Item)
                    f_GetNames = True
                End If
            Next
        End If

    End Function

    Private Sub p_SaveChanges()

        Dim o_Names As New List(Of String)

        If Not o__AssetDictionary Is Nothing Then

            ' The dictionary is cleared before refilling, so an editor with no names saves an
            ' empty dictionary.
            o__AssetDictionary.Clear()

            If f_GetNames(o_Names) Then
                o_Names.Sort()
                For Each s_Name As String In o_Names
                    o__AssetDictionary.Add(s_Name)
                Next
            End If

            o__AssetDictionary.SaveToDisk()
            ' Only the names baseline is reset here; the option baseline is not.
            s__NamesText = txtNames.Text
        End If

        ' The global option is written only when the checkbox differs from the value read at load
        ' time.
        If chkAccumulateAssets.Checked <> b__AccumulateAssets Then
            o_G.Options.AccumulateAssets = chkAccumulateAssets.Checked
        End If

    End Sub

#Region " Control Events "

    Private Sub btnSort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSort.Click
        Dim o_Names As New List(Of String)
        If f_GetNames(o_Names) Then
            If o_Names.Count > 1 Then o_Names.Sort()
            txtNames.Text = Join(o_Names.ToArray, CrLf)
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If f_HasUnsavedChanges() Then p_SaveChanges()
        ' Forces a clean state so that Close does not raise the save prompt again in FormClosing.
        b__HasUnsavedChanges = TriState.False
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Close still runs FormClosing, so unsaved edits prompt even on Cancel.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmAssetDictionaryEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If Not o__AssetDictionary Is Nothing AndAlso f_HasUnsavedChanges() Then
            Select Case MsgBox(String.Format("Save changes to {0}?", o__AssetDictionary.Caption), _
                               MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, _
                               My.Resources.T_AppNameShort)
                Case MsgBoxResult.Yes
                    p_SaveChanges()
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Case MsgBoxResult.No
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                ' Cancel, or dismissing the box, keeps the form open.
                Case Else
                    e.Cancel = True
            End Select
        End If

    End Sub

    Private Function f_HasUnsavedChanges() As Boolean

        Select Case b__HasUnsavedChanges
            Case TriState.True : Return True
            Case TriState.False : Return False
        End Select

        ' Or evaluates both comparisons, and either difference counts as unsaved.
        Return txtNames.Text <> s__NamesText Or chkAccumulateAssets.Checked <> b__AccumulateAssets

    End Function

#End Region

End Class
