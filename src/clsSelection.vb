''' <summary>
''' Caches the current selection of a MindManager document and works out, on request, whether the
''' activity and query commands may be enabled. Each Can property computes its answer once, stores
''' it as a TriState where UseDefault means not yet computed, and reuses it until Notify resets the
''' cache after a selection change, document activation or data edit. Properties that depend on
''' topics call p_LoadSelectedTopics, which reads the document's selection only when the cached list
''' is not already loaded. Destroy sets the topic list to Nothing, so members that load topics must
''' not be called after it.
''' </summary>
Friend Class clsSelection

  Private o__Map As clsMap
  Private m__Document As Mindjet.MindManager.Interop.Document

  ''' <summary>
  ''' True once m__SelectedTopics and m__PrimaryTopic hold the current selection; Notify and a
  ''' failed load set it back to False so the next read reloads.
  ''' </summary>
  Private b__SelectedTopics As Boolean = False
  Private m__SelectedTopics As New List(Of Mindjet.MindManager.Interop.Topic)
  Private m__PrimaryTopic As Mindjet.MindManager.Interop.Topic = Nothing

  ''' <summary>
  ''' Each flag caches one answer: UseDefault means it has not been computed since the last reset,
  ''' and True or False is the stored result.
  ''' </summary>
  Private b__CanEditActivity As TriState = TriState.UseDefault
  Private b__CanFinishActivity As TriState = TriState.UseDefault
  Private b__CanAddActivity As TriState = TriState.UseDefault
  Private b__CanInsertActivity As TriState = TriState.UseDefault
  Private b__CanEditQuery As TriState = TriState.UseDefault
  Private b__CanInsertQuery As TriState = TriState.UseDefault
  Private b__CanRefreshAllQueries As TriState = TriState.UseDefault
  Private b__CanRefreshSelectedQuery As TriState = TriState.UseDefault


  Friend Sub New(ByVal o_Map As clsMap, ByVal m_Document As Mindjet.MindManager.Interop.Document)
    o__Map = o_Map
    m__Document = m_Document
  End Sub


  Friend Sub Destroy()
    ' Each entry is set to Nothing before the list is dropped so that no interop topic reference
    ' remains held here.
    ClearSelectedTopicList(m__SelectedTopics)
    m__SelectedTopics = Nothing
    m__PrimaryTopic = Nothing
    m__Document = Nothing
    o__Map = Nothing
  End Sub


  Friend Sub Notify(ByVal e_Notification As clsMap.enumMapNotification, _
                    ByVal m_Topic As Mindjet.MindManager.Interop.Topic)

    ' Any other notification leaves the cached answers and topic list in place.
    Select Case e_Notification

    ' Activating a document or editing a topic also resets the cache, because the cached answers
    ' belong to the previous selection or to the topics' previous data.
    Case clsMap.enumMapNotification.edn_SelectionModified, _
         clsMap.enumMapNotification.edn_DocumentActivated, clsMap.enumMapNotification.edn_DataModified

      ' The selection has changed
      ' Clear cached values
      b__SelectedTopics = False
      b__CanEditActivity = TriState.UseDefault
      b__CanFinishActivity = TriState.UseDefault
      b__CanAddActivity = TriState.UseDefault
      b__CanInsertActivity = TriState.UseDefault
      b__CanEditQuery = TriState.UseDefault
      b__CanInsertQuery = TriState.UseDefault
      b__CanRefreshAllQueries = TriState.UseDefault
      b__CanRefreshSelectedQuery = TriState.UseDefault

    End Select

  End Sub


  ''' <summary>
  ''' Returns Nothing when the load failed or the selection has no primary topic.
  ''' </summary>
  Friend Function PrimaryTopic() As Mindjet.MindManager.Interop.Topic

    p_LoadSelectedTopics()
    PrimaryTopic = m__PrimaryTopic

  End Function


  ''' <summary>
  ''' The caller's list is emptied first, so afterwards it holds exactly the cached topics in
  ''' selection order; it must not be Nothing.
  ''' </summary>
  Friend Sub GetSelectedTopics(ByRef m_SelectedTopics As List(Of Mindjet.MindManager.Interop.Topic))

    p_LoadSelectedTopics()
    ClearSelectedTopicList(m_SelectedTopics)
    Dim i_Index As Integer
    For i_Index = 0 To m__SelectedTopics.Count - 1
      m_SelectedTopics.Add(m__SelectedTopics(i_Index))
    Next

  End Sub


  Friend ReadOnly Property CanEditActivity() As Boolean
    Get
      If b__CanEditActivity = TriState.UseDefault Then
        b__CanEditActivity = TriState.False
        p_LoadSelectedTopics()
        ' Any number of selected topics above zero enables editing; an empty selection leaves the
        ' cached False.
        If m__SelectedTopics.Count > 0 Then b__CanEditActivity = TriState.True
      End If
      CanEditActivity = f_TristateToBool(b__CanEditActivity)
    End Get
  End Property


  Friend ReadOnly Property CanFinishActivity() As Boolean
    Get
      If b__CanFinishActivity = TriState.UseDefault Then
        b__CanFinishActivity = TriState.False
        p_LoadSelectedTopics()
        For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
          Dim i_Complete As Integer = m_Topic.Task.Complete
          ' A topic qualifies only when neither its due date nor its completion is read-only and
          ' its percent complete is 0 to 99. For example, 100 means already finished and a
          ' negative value is excluded. The loop stops at the first qualifying topic.
          If Not m_Topic.Task.DueDateReadOnly AndAlso _
              Not m_Topic.Task.CompleteReadOnly AndAlso _
              (i_Complete >= 0 And i_Complete < 100) Then
            b__CanFinishActivity = TriState.True
            Exit For
          End If
        Next
      End If
      CanFinishActivity = f_TristateToBool(b__CanFinishActivity)
    End Get
  End Property


  Friend ReadOnly Property CanAddActivity() As Boolean
    Get
      If b__CanAddActivity = TriState.UseDefault Then
        b__CanAddActivity = TriState.False
        p_LoadSelectedTopics()
        If m__SelectedTopics.Count = 1 Then
          ' Needs exactly one selected topic that is neither the visible central topic nor
          ' floating, in a document that is not a flowchart. The non-short-circuit And evaluates
          ' all three interop calls.
          b__CanAddActivity = f_BoolToTristate( _
              (Not m__SelectedTopics(0).IsVisibleCentralTopic) And _
              (Not m__SelectedTopics(0).IsFloatingTopic) And _
              (Not m__Document.IsFlowchart) _
              )
        End If
      End If
      CanAddActivity = f_TristateToBool(b__CanAddActivity)
    End Get
  End Property


  Friend ReadOnly Property CanInsertActivity() As Boolean
    Get
      If b__CanInsertActivity = TriState.UseDefault Then
        p_LoadSelectedTopics()
        ' True only for exactly one selected topic; zero or several give False.
        b__CanInsertActivity = f_BoolToTristate(m__SelectedTopics.Count = 1)
      End If
      CanInsertActivity = f_TristateToBool(b__CanInsertActivity)
    End Get
  End Property


  Friend ReadOnly Property CanEditQuery() As Boolean
    Get
      If b__CanEditQuery = TriState.UseDefault Then
        p_LoadSelectedTopics()
        b__CanEditQuery = f_BoolToTristate(m__SelectedTopics.Count = 1)
      End If
      CanEditQuery = f_TristateToBool(b__CanEditQuery)
    End Get
  End Property


  Friend ReadOnly Property CanInsertQuery() As Boolean
    Get
      If b__CanInsertQuery = TriState.UseDefault Then
        p_LoadSelectedTopics()
        ' Same single-topic rule as CanEditQuery, but also requires that the document is not a
        ' flowchart.
        b__CanInsertQuery = f_BoolToTristate(m__SelectedTopics.Count = 1 And _
                                             (Not m__Document.IsFlowchart))
      End If
      CanInsertQuery = f_TristateToBool(b__CanInsertQuery)
    End Get
  End Property


  Friend ReadOnly Property CanRefreshAllQueries() As Boolean
    Get
      If b__CanRefreshAllQueries = TriState.UseDefault Then
        b__CanRefreshAllQueries = TriState.False
        ' Depends only on the document type, not on the selection, so selection changes recompute
        ' the same value.
        If m__Document.Type = Mindjet.MindManager.Interop.MmDocumentType.mmDocumentTypeMap Then
          b__CanRefreshAllQueries = TriState.True
        End If
      End If
      CanRefreshAllQueries = f_TristateToBool(b__CanRefreshAllQueries)
    End Get
  End Property


  Friend ReadOnly Property CanRefreshSelectedQuery() As Boolean
    Get
      If b__CanRefreshSelectedQuery = TriState.UseDefault Then
        b__CanRefreshSelectedQuery = TriState.False
        ' A selected refresh first requires refresh-all to be possible; then every selected topic
        ' must pass f_HasBusinessTopic, and an empty selection stays False.
        If CanRefreshAllQueries Then
          p_LoadSelectedTopics()
          If m__SelectedTopics.Count > 0 Then
            b__CanRefreshSelectedQuery = TriState.True
            For Each m_Topic As Mindjet.MindManager.Interop.Topic In m__SelectedTopics
              If Not f_HasBusinessTopic(m_Topic) Then
                b__CanRefreshSelectedQuery = TriState.False
                Exit For
              End If
            Next
          End If
        End If
      End If
      CanRefreshSelectedQuery = f_TristateToBool(b__CanRefreshSelectedQuery)
    End Get
  End Property


  Private Sub p_LoadSelectedTopics()

    ' When diagnostic event tracing is on, each call is logged with the current loaded flag.
    With o_G.Diagnostic
      If .Events Then
        .Append(String.Format("clsSelection.p_LoadSelectedTopics(b__SelectedTopics = {0})", b__SelectedTopics.ToString))
      End If
    End With

    If Not b__SelectedTopics Then
      ClearSelectedTopicList(m__SelectedTopics)
      m__PrimaryTopic = Nothing
      Try
        ' Only topic objects are kept; other selected document objects are skipped.
        For Each m_DocumentObject As Mindjet.MindManager.Interop.DocumentObject In _
            m__Document.Selection
          If m_DocumentObject.Type = Mindjet.MindManager.Interop.MmDocumentObjectType.mmDocumentObjectTypeTopic Then
            m__SelectedTopics.Add(CType(m_DocumentObject, Mindjet.MindManager.Interop.Topic))
          End If
        Next
        m__PrimaryTopic = m__Document.Selection.PrimaryTopic
        ' The flag is set only after the whole selection has been read. If an exception occurs,
        ' the flag stays False so the next call retries, while the list keeps whatever was added
        ' before the failure.
        b__SelectedTopics = True
      Catch eException As Exception
        b__SelectedTopics = False
      End Try

    End If

  End Sub


  ''' <summary>
  ''' Releases each element's reference and then empties the list. The same list object is reused,
  ''' not replaced.
  ''' </summary>
  Friend Sub ClearSelectedTopicList(ByRef m_SelectedTopics As List(Of Mindjet.MindManager.Interop.Topic))
    Dim i_Index As Integer

    For i_Index = 0 To m_SelectedTopics.Count - 1
      m_SelectedTopics(i_Index) = Nothing
    Next

    m_SelectedTopics.Clear()

  End Sub

End Class
