' Runs a caller-supplied handler inside a MindManager document transaction. Execute picks the
' document, reuses the stored transaction while the document stays the same, and starts it. It
' then polls until the transaction has finished. The transaction's Execute event calls the handler
' stored in p__Handler. Failures in either step are reported through p_HandleError.
Imports System.Threading
Imports Mindjet.MindManager.Interop
Friend Class clsTransactionWrapper
  Private s__Name As String
  Private m__Document As Document = Nothing
  Private WithEvents m__Transaction As Transaction = Nothing
  Private p__Handler As TransactionHandler

  Friend Sub New(s_Name As String)
    s__Name = s_Name
  End Sub

  Friend Delegate Sub TransactionHandler(m_Document As Document)

  Friend Function Execute(m_Document As Document, p_Handler As TransactionHandler, Optional b_IsUndoable As Boolean = False, Optional s_UndoCaption As String = "", Optional s_Context As String = "") As Boolean
    Dim b_Success As Boolean = False

    Try
      ' If no document is given and none are open, nothing runs and Execute returns False.
      If (m_Document Is Nothing) AndAlso (ConnectFunctions.m_MindManager.Documents.Count > 0) Then m_Document = ConnectFunctions.m_MindManager.ActiveDocument

      If m_Document IsNot Nothing Then
        ' A new transaction is created only when the document changes or the previous one was
        ' cleared after an error. Otherwise the undo caption and undoable setting from that
        ' earlier call still apply.
        If (m_Document IsNot m__Document) Or m__Transaction Is Nothing Then
          m__Document = m_Document
          m__Transaction = m__Document.NewTransaction(s_UndoCaption)
          m__Transaction.IsUndoable = b_IsUndoable
        End If

        ' This must be set before Start, because the event handler reads it.
        p__Handler = p_Handler
        If m__Transaction IsNot Nothing Then
          Call m__Transaction.Start()
          Call Thread.Sleep(10)
          ' Busy-waits, yielding the thread, until the transaction stops executing.
          Do While m__Transaction.IsExecuting
            Call Thread.Sleep(0)
          Loop

          b_Success = True
        End If
      End If
    Catch ex As Exception
      Call p_HandleError("", f_Format("clsTransactionWrapper(%1%).Execute failed (%2%) :%n%%3%%n%%4%", s__Name, s_Context, ex.Message, ex.StackTrace, "%5%", "%6%", "%7%", "%8%", "%9%"), Nothing)
      b_Success = False
      ' Clearing this forces a fresh transaction on the next Execute.
      m__Transaction = Nothing
    End Try

    Return b_Success
  End Function

  Friend Sub Destroy()
    If m__Document IsNot Nothing Then m__Document = Nothing
    If m__Transaction IsNot Nothing Then m__Transaction = Nothing
    p__Handler = Nothing
  End Sub

  Private Sub m_Transaction_Execute(m_Document As Document) Handles m__Transaction.Execute
    Try
      '*** Invoke calling procedure
      Call p__Handler.Invoke(m_Document)
    Catch ex As Exception
      ' Exceptions thrown by the handler are caught here, so Execute can still report success.
      Call p_HandleError("", f_Format("clsTransactionWrapper(%1%) execution callback failed:%n%%2%%n%%3%", s__Name, ex.Message, ex.StackTrace, "%4%", "%5%", "%6%", "%7%", "%8%", "%9%"), Nothing)
    End Try
  End Sub

End Class
