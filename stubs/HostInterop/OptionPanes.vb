' Stand-in for the mind-mapping host: the panes add-ins put in the host's Options dialog.

Namespace Mindjet.MindManager.Interop

    Public Class OptionPanes
        Implements IEnumerable

        Private ReadOnly l__Panes As New List(Of OptionPane)

        Friend Sub New()
        End Sub

        Public Function Add(hWnd As Integer, Caption As String) As OptionPane
            Dim m_Pane As New OptionPane(Me, hWnd, Caption)
            l__Panes.Add(m_Pane)
            Return m_Pane
        End Function

        Friend Sub Remove(ByVal m_Pane As OptionPane)
            l__Panes.Remove(m_Pane)
        End Sub

        ''' <summary>
        ''' Host side: the panes in the order they were added.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return l__Panes.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class OptionPane

        Private ReadOnly m__Parent As OptionPanes

        Public Event InitializeData(pOptionPane As OptionPane)
        Public Event ValidateData(pOptionPane As OptionPane, ByRef pIsValid As Boolean)
        Public Event Submit(pOptionPane As OptionPane)

        Friend Sub New(ByVal m_Parent As OptionPanes, ByVal i_HWnd As Integer, ByVal s_Caption As String)
            m__Parent = m_Parent
            hWnd = i_HWnd
            Caption = s_Caption
        End Sub

        ''' <summary>
        ''' Host side: the handle of the add-in's window the pane shows, and its caption.
        ''' </summary>
        Public ReadOnly Property hWnd As Integer
        Public ReadOnly Property Caption As String

        Public Sub Delete()
            m__Parent.Remove(Me)
        End Sub

        ''' <summary>
        ''' Host side: the Options dialog opens. A handler that throws is reported on the console.
        ''' </summary>
        Public Sub RaiseInitializeData()
            If InitializeDataEvent Is Nothing Then Return
            For Each d_Handler As InitializeDataEventHandler In InitializeDataEvent.GetInvocationList()
                Try
                    d_Handler.Invoke(Me)
                Catch ex As Exception
                    p_ReportHandlerError("InitializeData of option pane " & Caption, ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Host side: the user pressed OK; returns whether the pane's data is valid (True unless a
        ''' handler says otherwise).
        ''' </summary>
        Public Function RaiseValidateData() As Boolean
            Dim b_Valid As Boolean = True
            If ValidateDataEvent Is Nothing Then Return b_Valid
            For Each d_Handler As ValidateDataEventHandler In ValidateDataEvent.GetInvocationList()
                Try
                    d_Handler.Invoke(Me, b_Valid)
                Catch ex As Exception
                    p_ReportHandlerError("ValidateData of option pane " & Caption, ex)
                End Try
            Next
            Return b_Valid
        End Function

        ''' <summary>
        ''' Host side: every pane was valid; the data is to be kept.
        ''' </summary>
        Public Sub RaiseSubmit()
            If SubmitEvent Is Nothing Then Return
            For Each d_Handler As SubmitEventHandler In SubmitEvent.GetInvocationList()
                Try
                    d_Handler.Invoke(Me)
                Catch ex As Exception
                    p_ReportHandlerError("Submit of option pane " & Caption, ex)
                End Try
            Next
        End Sub

    End Class

End Namespace
