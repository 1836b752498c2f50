Imports Mindjet.MindManager


Module TaskPane

#Region "f_SetTaskPaneHWnd"

  ''' <summary>
  ''' Reuses a pane whose caption and tab caption both match, or adds one, then sets its handle to
  ''' i_HWnd. b_Existed and i_SavedHWnd are reset only when m_TaskPane comes in as Nothing.
  ''' </summary>
  Friend Function f_CreateTaskPane(ByRef m_TaskPane As Interop.TaskPane, _
                                   ByRef b_Existed As Boolean, ByRef i_SavedHWnd As Integer, _
                                   ByVal i_HWnd As Integer, ByVal s_IconPath As String, _
                                   ByVal s_Caption As String, ByVal s_TabCaption As String) As Boolean
    ' This function checks to see if the taskpane already exists, 
    ' If so, it returns the hwnd and records that the taskpane already existed
    ' If not, it adds the task pane, records that the taskpane did not exist, 
    ' and sets the taskpane's hwnd


    Dim i_TPNum As Integer
    Dim b_ReturnValue As Boolean = True

    ' Errors while searching are ignored, so a failed search falls through to adding a new pane.
    Try
      If m_TaskPane Is Nothing Then
        b_Existed = False
        i_SavedHWnd = 0
        With ConnectFunctions.m_MindManager
          For i_TPNum = 1 To .TaskPanes.Count
            If ConnectFunctions.m_MindManager.TaskPanes(i_TPNum).Caption = s_Caption AndAlso _
            ConnectFunctions.m_MindManager.TaskPanes(i_TPNum).TabCaption = s_TabCaption Then
              m_TaskPane = ConnectFunctions.m_MindManager.TaskPanes(i_TPNum)
              ' Saves the found pane's handle so f_DestroyTaskPane can restore it.
              i_SavedHWnd = f_GetTaskPaneHwnd(m_TaskPane)
              b_Existed = True
              Exit For
            End If
          Next
        End With
      End If

    Catch ex As Exception
    End Try

    If m_TaskPane Is Nothing Then
      Try
        m_TaskPane = ConnectFunctions.m_MindManager.TaskPanes.Add(i_HWnd, s_IconPath, s_Caption, s_TabCaption)
      Catch ex As Exception
        p_HandleError("While creating TaskPane", "", ex)
        b_ReturnValue = False
      End Try
    Else
      'The Task pane was already created, set it.
      b_ReturnValue = f_SetTaskPaneHWnd(m_TaskPane, i_HWnd)
    End If

    Return (b_ReturnValue And (Not (m_TaskPane Is Nothing)))

  End Function

  ''' <summary>
  ''' Returns 0 when there is no pane or the handle cannot be read.
  ''' </summary>
  Friend Function f_GetTaskPaneHwnd(ByRef m_TaskPane As Interop.TaskPane) As Integer
    'This procedure is used to consistently handle errors when using the hwnd property of the taskpane object
    Dim i_HWnd As Integer

    i_HWnd = 0
    If Not m_TaskPane Is Nothing Then
      Try
        i_HWnd = m_TaskPane.hWnd
      Catch ex As Exception
        p_HandleError("While reading TaskPane.Hwnd", "", ex)
      End Try
    End If

    Return i_HWnd

  End Function

  Friend Function f_SetTaskPaneHWnd(ByRef m_TaskPane As Interop.TaskPane, ByVal i_HWnd As Integer) As Boolean
    'This function sets the value of the Taskpane.Hwnd variable
    Dim b_ReturnValue As Boolean = False

    b_ReturnValue = Not (m_TaskPane Is Nothing)
    If b_ReturnValue Then
      Try
        m_TaskPane.hWnd = i_HWnd
      Catch ex As Exception
        p_HandleError("While updating TaskPane window handle", "", ex)
        b_ReturnValue = False
      End Try
    End If

    Return b_ReturnValue

  End Function

  Friend Function f_DestroyTaskPane(ByRef m_TaskPane As Interop.TaskPane, _
                                  ByRef b_Existed As Boolean, ByRef i_SavedHWnd As Integer) As Boolean
    Dim b_ReturnValue As Boolean = False

    If Not m_TaskPane Is Nothing Then
      ' A pane found by f_CreateTaskPane gets its saved handle back instead of being deleted.
      If b_Existed Then
        b_ReturnValue = f_SetTaskPaneHWnd(m_TaskPane, i_SavedHWnd)
      Else
        m_TaskPane.Visible = False
        m_TaskPane.Delete()
        b_ReturnValue = True
      End If
      ' Clearing the reference makes the next f_CreateTaskPane search again.
      m_TaskPane = Nothing
    End If

    Return b_ReturnValue

  End Function

#End Region


End Module
