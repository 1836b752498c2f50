' Keeps a registry of source documents keyed by file path, each holding the IDs of the subscribers
' that use it. Subscribe finds or creates the entry, loads it, and records the subscriber.
' Unsubscribe only removes subscriber IDs and sets a shared cleanup flag. Destroying and dropping
' documents that no subscriber uses is deferred to RemoveUnsubscribedDocuments, which acts only
' when that flag is set. Dump writes the registry, or each document's links, as an HTML table.
Imports Mindjet.MindManager.Interop

Friend Class clsSourceDocs
  Private o__SourceDocs As New Dictionary(Of String, clsSourceDoc)
  Private b__CleanupRequired As Boolean = False

  Friend Sub Destroy()
    For Each oD As KeyValuePair(Of String, clsSourceDoc) In o__SourceDocs
      oD.Value.Destroy(True)
    Next

    Call o__SourceDocs.Clear()
    ' Any later use of this instance throws a NullReferenceException, so Destroy must be the last
    ' call.
    o__SourceDocs = Nothing
  End Sub

  Friend ReadOnly Property Count As Integer
    Get
      Return o__SourceDocs.Count
    End Get
  End Property

  Default Friend ReadOnly Property SourceDoc(s_SourceFilePath As String) As clsSourceDoc
    Get
      Dim oSD As clsSourceDoc = Nothing

      ' An unknown path returns Nothing instead of letting the dictionary indexer throw
      ' KeyNotFoundException.
      If o__SourceDocs.ContainsKey(s_SourceFilePath) Then
        oSD = o__SourceDocs(s_SourceFilePath)
      End If

      Return oSD
    End Get
  End Property

  Default Friend ReadOnly Property SourceDoc(m_Document As Document) As clsSourceDoc
    Get
      ' The document's FullName must match the exact path key used when the entry was added.
      Return Me.SourceDoc(m_Document.FullName)
    End Get
  End Property

  Default Friend ReadOnly Property SourceDoc(i_DocumentID As Integer) As clsSourceDoc
    Get
      Dim oSD As clsSourceDoc = Nothing

      ' A linear scan that returns the first document whose ID matches, or Nothing if none does.
      For Each oSDPair As KeyValuePair(Of String, clsSourceDoc) In o__SourceDocs
        If oSDPair.Value.DocumentID = i_DocumentID Then
          oSD = oSDPair.Value
          Exit For
        End If
      Next

      Return oSD
    End Get
  End Property

  Friend Function IsLoaded(s_SourceFilePath As String) As Boolean
    Dim b_Loaded As Boolean = False

    Dim oSD As clsSourceDoc = Me.SourceDoc(s_SourceFilePath)
    If oSD IsNot Nothing Then
      ' A registered document whose status is anything other than loaded also counts as not
      ' loaded.
      b_Loaded = (oSD.Status = clsSourceDoc.enumSourceDocStatus.sds_Loaded)
    End If
    oSD = Nothing

    Return b_Loaded
  End Function

  Friend Function IsLoaded(m_Document As Document) As Boolean
    Return Me.IsLoaded(m_Document.FullName)
  End Function

  Friend Function Subscribe(i_SubscriberID As Integer, s_SourceFilePath As String, e_Action As clsDocLink.enumDocLinkAction, b_PublishOnly As Boolean) As clsSourceDoc
    o_G.SetProgressStatus(frmProgressBar.enumProgressStatus.prg_Scanning, "", "")
    Dim oSD As clsSourceDoc = Me.SourceDoc(s_SourceFilePath)
    If oSD Is Nothing Then
      oSD = New clsSourceDoc
      oSD.FilePath = s_SourceFilePath
      Call o__SourceDocs.Add(s_SourceFilePath, oSD)

      ' A newly created entry has nothing loaded yet, so the reload actions are turned into their
      ' plain load equivalents.
      If e_Action = clsDocLink.enumDocLinkAction.dla_Reload Then e_Action = clsDocLink.enumDocLinkAction.dla_Load
      If e_Action = clsDocLink.enumDocLinkAction.dla_ReloadAll Then e_Action = clsDocLink.enumDocLinkAction.dla_LoadAll
    End If

    If oSD.Load(e_Action, b_PublishOnly) Then
      Call oSD.AddSubscriber(i_SubscriberID)
    Else
      ' On a failed load, the subscriber is taken off the entry. If no subscribers remain, the
      ' entry is flagged for cleanup, so even a just-created entry is removed by the next
      ' RemoveUnsubscribedDocuments. The caller gets Nothing.
      Call Me.Unsubscribe(i_SubscriberID, s_SourceFilePath, clsDocLink.enumDocLinkAction.dla_Load)
      oSD = Nothing
    End If

    Return oSD
  End Function

  Friend Sub Unsubscribe(i_SubscriberID As Integer, s_SourceFilePath As String, e_FollowingAction As clsDocLink.enumDocLinkAction)
    If o__SourceDocs.ContainsKey(s_SourceFilePath) Then
      Dim oSD As clsSourceDoc = o__SourceDocs(s_SourceFilePath)

      Call oSD.RemoveSubscriber(i_SubscriberID)
      ' The entry stays in the dictionary for now and is removed later by
      ' RemoveUnsubscribedDocuments.
      If Not oSD.HasSubscribers Then b__CleanupRequired = True
    End If
  End Sub

  ''' <summary>
  ''' Removes this subscriber from every document that has it, flagging cleanup whenever a document
  ''' is left with no subscribers.
  ''' </summary>
  Friend Sub Unsubscribe(i_SubscriberID As Integer)
    For Each oSD As KeyValuePair(Of String, clsSourceDoc) In o__SourceDocs
      If oSD.Value.HasSubscriber(i_SubscriberID) Then
        Call oSD.Value.RemoveSubscriber(i_SubscriberID)
        If Not oSD.Value.HasSubscribers Then b__CleanupRequired = True
      End If
    Next
  End Sub

  Friend Sub RemoveUnsubscribedDocuments()
    Dim b_RestartScan As Boolean = b__CleanupRequired

    Dim i_Counter As Integer = 0
    ' Removing an entry would invalidate the running For Each enumerator. So each pass removes at
    ' most one document, exits, and rescans until a pass removes nothing. For example, with two of
    ' three documents unsubscribed, it takes three passes.
    Do While b_RestartScan
      b_RestartScan = False
      For Each oSD As KeyValuePair(Of String, clsSourceDoc) In o__SourceDocs
        If Not oSD.Value.HasSubscribers Then
          Call oSD.Value.Destroy(False)
          Call o__SourceDocs.Remove(oSD.Key)
          i_Counter += 1
          b_RestartScan = True
          Exit For
        End If
      Next
    Loop
    b__CleanupRequired = False

  End Sub

  Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder, b_DocLinks As Boolean)
    ' The count heading is passed only to the first document's dump and is blanked afterwards.
    Dim s_Dump As String = String.Format("{0} document(s) in o_G.SourceDocs", Me.Count.ToString)

    If Me.Count = 0 Then
      sb_Dump.AppendLine(String.Format("<p>{0}</p>", s_Dump))
    Else
      If Not b_DocLinks Then
        ' The session ID is written only in the document dump, not in the doc-link dump.
        sb_Dump.AppendLine(String.Format("<p>Session subscriber ID {0}</p>", o_G.Options.SessionID.ToString))
      End If
      sb_Dump.AppendLine("<table border=""1"" cellspacing=""0"" cellpadding=""3"">")

      For Each oSD As KeyValuePair(Of String, clsSourceDoc) In o__SourceDocs
        With oSD.Value
          If b_DocLinks Then
            Call .DocLinks.Dump(sb_Dump, s_Dump)
          Else
            Call .Dump(sb_Dump, s_Dump)
          End If
          s_Dump = String.Empty
        End With
      Next

      sb_Dump.AppendLine("</table><p></p>")
    End If

  End Sub

End Class
