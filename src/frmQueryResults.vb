Imports System.Data

''' <summary>
''' The grid and the error box both fill the lower panel. Only one is visible at a time.
''' </summary>
Public Class frmQueryResults

    ' Results of a test query/results run.

    Friend Property Query() As String
        Get
            Return txtQuery.Text
        End Get
        Set(ByVal s_Query As String)
            With txtQuery
                .Text = s_Query
                ' Puts the caret at the end with nothing selected. s_Query must not be Nothing, or
                ' Length fails.
                .SelectionStart = s_Query.Length
                .SelectionLength = 0
            End With
        End Set
    End Property

    Friend Sub SetDataTable(ByVal s_Caption As String, _
                            ByVal o_DataTable As DataTable)

        ' Set data source to display data on the form.

        ' Set caption.
        Me.Text = s_Caption

        ' Set visibility.
        txtError.Visible = False
        ' Hiding the error box lets the grid fill the lower panel.
        gridResults.Visible = True

        ' Set data table.
        gridResults.DataSource = o_DataTable

    End Sub

    Friend Sub SetError(ByVal s_Caption As String, _
                        ByVal s_Error As String)

        ' Set caption.
        Me.Text = s_Caption

        ' Show error message.

        ' Set visibility.
        gridResults.Visible = False
        With txtError
            .Visible = True
            .Text = s_Error
            ' s_Error must not be Nothing. The box is made read-only on every call.
            .SelectionStart = s_Error.Length
            .SelectionLength = 0
            .ReadOnly = True
        End With

    End Sub


End Class
