''' <summary>
''' Keeps one clsMap per open MindManager document in a slot array whose size only grows, and tracks
''' which of those maps is active. Documents are looked up by object identity. The default Map
''' property finds or creates an entry, and creating one links it to its source document.
''' ActivateDocument, DeactivateDocument and RemoveDocument keep the active map, the RM pane and the
''' source documents in step as documents open, switch and close. The Import methods and Dump pass
''' their work on to every occupied slot in index order.
''' </summary>
Friend Class clsMaps

#Region "Members"
    ''' <summary>
    ''' Slot array holding m_nSize entries. A removed map leaves Nothing in its slot, so every loop
    ''' must skip empty entries.
    ''' </summary>
    Private m_Maps() As clsMap
    ''' <summary>
    ''' Number of occupied slots. It is always less than or equal to m_nSize.
    ''' </summary>
    Private m_nCount As Integer
    ''' <summary>
    ''' Allocated length of m_Maps. It only ever grows, because RemoveDocument empties a slot
    ''' without shrinking the array.
    ''' </summary>
    Private m_nSize As Integer
    Private m_ActiveMap As clsMap
#End Region ' Members

#Region "Destructors"
    ''' <summary>
    ''' Destroys every live map before dropping the array, then resets both counters so the instance
    ''' is back in the state New leaves it in.
    ''' </summary>
    Friend Sub Destroy()
        Dim i As Integer
        For i = 0 To m_nSize - 1
            If Not m_Maps(i) Is Nothing Then
                m_Maps(i).Destroy()
                m_Maps(i) = Nothing
            End If
        Next i
        m_Maps = Nothing
        m_ActiveMap = Nothing
        m_nSize = 0
        m_nCount = 0
    End Sub
#End Region ' Destructors

#Region "Constructors"
    Friend Sub New()
        m_nCount = 0
        m_nSize = 0
        m_ActiveMap = Nothing
        m_Maps = Nothing
    End Sub
#End Region ' Constructors

#Region "Interface"
    Friend Sub ImportResources()
        Dim i As Integer
        For i = 0 To m_nSize - 1
            If Not m_Maps(i) Is Nothing Then
                m_Maps(i).ImportResources()
            End If
        Next i
    End Sub
    Friend Sub ImportContexts()
        Dim i As Integer
        For i = 0 To m_nSize - 1
            If Not m_Maps(i) Is Nothing Then
                m_Maps(i).ImportContexts()
            End If
        Next i
    End Sub
    Friend Sub ImportAreas()
        Dim i As Integer
        For i = 0 To m_nSize - 1
            If Not m_Maps(i) Is Nothing Then
                m_Maps(i).ImportAreas()
            End If
        Next i
    End Sub
    ''' <summary>
    ''' True whenever an active map is set, whether or not that map is valid.
    ''' </summary>
    Friend ReadOnly Property HasActiveMap() As Boolean
        Get
            Dim b As Boolean
            b = False
            If m_ActiveMap Is Nothing Then
                b = False
            Else
                b = True
            End If
            HasActiveMap = b
        End Get
    End Property

    ''' <summary>
    ''' False when there is no active map; otherwise the active map's own IsValidMap decides.
    ''' </summary>
    Friend ReadOnly Property HasValidMap() As Boolean
        Get
            Dim b As Boolean
            b = False
            If HasActiveMap Then
                b = ActiveMap.IsValidMap
            End If
            HasValidMap = b
        End Get
    End Property

    Friend Property ActiveMap() As clsMap
        Get
            Return m_ActiveMap
        End Get

        Set(value As clsMap)
            ' Reassigning the same map is a no-op.
            If Not (value Is m_ActiveMap) Then
                m_ActiveMap = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Looks up the map for the document, creating it if needed, and makes it active before sending
    ''' the activation notice, so handlers of that notice already see it as ActiveMap.
    ''' </summary>
    Friend Sub ActivateDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document)
        Dim o_Map As clsMap
        o_Map = Map(m_Document, True)
        Me.ActiveMap = o_Map
        ActiveMap.Notify(clsMap.enumMapNotification.edn_DocumentActivated, Nothing)
        o_Map = Nothing
    End Sub

    ''' <summary>
    ''' Sends the deactivation notice while the map is still active, and only then clears it.
    ''' </summary>
    Friend Sub DeactivateDocument()
        ActiveMap.Notify(clsMap.enumMapNotification.edn_DocumentDeactivated, Nothing)
        ActiveMap = Nothing
    End Sub

    Friend Sub RemoveDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document)

        ' Deactivation must come first, so the notice reaches the map before Destroy runs below.
        If Not (m_ActiveMap Is Nothing) AndAlso Not (m_Document Is Nothing) AndAlso (m_Document Is m_ActiveMap.Document) Then
            ' RemoveDocument - active document must be deactivated first ...
            DeactivateDocument()
        End If

        Dim n_Idx As Integer
        n_Idx = f_IndexOfDocument(m_Document)
        ' N_NoIndex is the not-found result of f_IndexOfDocument and f_IndexOfMap.
        If Not (n_Idx = N_NoIndex) Then
            If Not (m_Maps(n_Idx) Is Nothing) Then

                ' Clears the pane's reference before Destroy, so the pane is not left pointing at
                ' a destroyed map.
                If ConnectFunctions.o_G.HasRMPane() AndAlso (ConnectFunctions.o_G.RMPane.RefreshableMap Is m_Maps(n_Idx)) Then
                    ConnectFunctions.o_G.RMPane.RefreshableMap = Nothing
                End If

                Dim o_SourceDoc As clsSourceDoc
                o_SourceDoc = ConnectFunctions.o_G.SourceDocs(m_Maps(n_Idx).Document)
                If Not (o_SourceDoc Is Nothing) Then
                    If m_Maps(n_Idx).HasBeenEdited() Then
                        o_SourceDoc.IsReloadRequired(False) = True   ' changes will be lost if this is not set in advance
                    End If
                    o_SourceDoc.SourceMap = Nothing
                    o_SourceDoc = Nothing
                End If

                m_Maps(n_Idx).Destroy()
                m_Maps(n_Idx) = Nothing
                ' The slot stays allocated with Nothing in it, so the next created map can reuse
                ' it. For example, with slots 0–2 full and slot 1 removed, count drops to 2 while
                ' size stays 3.
                m_nCount -= 1
                ' After the last map is gone, any active map is cleared directly. A visible pane
                ' then gets a deactivation notice with a Nothing map.
                If m_nCount = 0 Then
                    m_ActiveMap = Nothing
                    If ConnectFunctions.o_G.HasRMPane() AndAlso ConnectFunctions.o_G.RMPane.Visible Then
                        ConnectFunctions.o_G.RMPane.Notify(Nothing, clsMap.enumMapNotification.edn_DocumentDeactivated, Nothing)
                    End If
                End If
            End If
        End If

        ' Runs whether or not the document was found among the maps.
        ConnectFunctions.o_G.AssetDictionaries.ScheduleForSave = True
    End Sub
    Friend ReadOnly Property Count() As Integer
        Get
            Return m_nCount
        End Get
    End Property
    ''' <summary>
    ''' Returns the map held for the document. If none exists, it returns Nothing unless
    ''' b_CreateIfNotFound is set; in that case a new map is placed in a free slot and the matching
    ''' source document, found by the document's FullName, gets this document as its SourceMap.
    ''' </summary>
    Default Friend ReadOnly Property Map(ByVal m_Document As Mindjet.MindManager.Interop.Document, ByVal b_CreateIfNotFound As Boolean) As clsMap
        Get
            Dim n_Idx As Integer
            n_Idx = f_IndexOfDocument(m_Document)
            Map = Nothing
            If n_Idx = N_NoIndex Then
                If b_CreateIfNotFound Then
                    n_Idx = f_FirstFree(m_Document)

                    Dim o_SourceDoc As clsSourceDoc
                    Map = m_Maps(n_Idx)

                    o_SourceDoc = ConnectFunctions.o_G.SourceDocs(m_Document.FullName)
                    If Not (o_SourceDoc Is Nothing) Then
                        o_SourceDoc.SourceMap = m_Document
                        o_SourceDoc = Nothing
                    End If

                End If
            Else
                Map = m_Maps(n_Idx)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Finds the lowest empty slot, or appends one when all are full, and builds a new clsMap there
    ''' that is told its own slot index. For example, with m_nSize 3 and no empty slot, index 3 is
    ''' used and size becomes 4. When m_Maps is Nothing and size is 0, ReDim Preserve creates a
    ''' one-element array.
    ''' </summary>
    Private Function f_FirstFree(ByVal m_Document As Mindjet.MindManager.Interop.Document) As Integer
        Dim i As Integer
        Dim n_Idx As Integer
        n_Idx = -1
        For i = 0 To m_nSize - 1
            If m_Maps(i) Is Nothing Then
                n_Idx = i
                Exit For
            End If
        Next i
        If n_Idx < 0 Then
            ' - no free slots found; all are full, so append a new free slot...
            n_Idx = m_nSize
            ReDim Preserve m_Maps(n_Idx)
            m_nSize += 1
        End If
        m_Maps(n_Idx) = New clsMap(m_Document, n_Idx)
        m_nCount += 1
        f_FirstFree = n_Idx
    End Function
    Friend Function ContainsMap(ByVal o_Map As clsMap) As Boolean
        ContainsMap = Not (f_IndexOfMap(o_Map) = N_NoIndex)
    End Function
    Friend Function ContainsDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document) As Boolean
        ContainsDocument = Not (f_IndexOfDocument(m_Document) = N_NoIndex)
    End Function
    ''' <summary>
    ''' Compares by reference, so only the same Document object matches. A Nothing argument gives
    ''' N_NoIndex without scanning.
    ''' </summary>
    Private Function f_IndexOfDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document) As Integer
        Dim i As Integer
        f_IndexOfDocument = N_NoIndex
        If Not m_Document Is Nothing Then
            For i = 0 To m_nSize - 1
                If Not m_Maps(i) Is Nothing Then
                    If m_Maps(i).Document Is m_Document Then
                        f_IndexOfDocument = i
                        Exit For
                    End If
                End If
            Next i
        End If
    End Function
    ''' <summary>
    ''' Reference match against each live slot. It returns the first hit, or N_NoIndex for Nothing
    ''' or for a map not held here.
    ''' </summary>
    Private Function f_IndexOfMap(ByVal o_Map As clsMap) As Integer
        Dim i As Integer
        f_IndexOfMap = N_NoIndex
        If Not o_Map Is Nothing Then
            For i = 0 To m_nSize - 1
                If Not m_Maps(i) Is Nothing Then
                    If m_Maps(i) Is o_Map Then
                        f_IndexOfMap = i
                        Exit For
                    End If
                End If
            Next i
        End If
    End Function
    ''' <summary>
    ''' Walks every open MindManager document. Only the current active document is activated here;
    ''' the others just get a map created.
    ''' </summary>
    Friend Sub Load()
        Dim ol_Documents As Mindjet.MindManager.Interop.Documents
        Dim m_Document As Mindjet.MindManager.Interop.Document
        ol_Documents = ConnectFunctions.m_MindManager.Documents

        For Each m_Document In ol_Documents
            If m_Document Is ConnectFunctions.m_MindManager.ActiveDocument Then
                ActivateDocument(m_Document)
            Else
                ' Create the policy map object with out activating it, the MindManager might
                ' not be in a proper state, especially not with a proper active docuement
                ' and active selection. The correct activation of the document (in MM-speak)
                ' will be done by ConnectFunctions.m_EventSink_AfterDocumentOpen.
                ' THIS WAY THE ACTIVATION PROCESS IS ALWAYS THE SAME FOR THE INITIAL OPEN DOCUMENT AND ANY ADDITIONAL
                ' DOCUMENT!
                Dim o_Tmp As clsMap
                o_Tmp = Map(m_Document, True)
            End If
        Next m_Document
        m_Document = Nothing
    End Sub

    ''' <summary>
    ''' Writes an HTML summary. With no maps it writes a single paragraph; otherwise it writes a
    ''' table in which only the first live map gets the count caption, since the caption is emptied
    ''' after that first call.
    ''' </summary>
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder)
        Dim s_Caption As String
        s_Caption = String.Format("{0} maps(s) in o_G.Maps", Me.Count.ToString)
        If (Me.Count = 0) Then
            sb_Dump.AppendLine(String.Format("<p>{0}</p>", s_Caption))
        Else
            sb_Dump.AppendLine("<table border=""1"" cellspacing=""0"" cellpadding=""3"">")
            Dim i As Integer
            For i = 0 To m_nSize - 1
                If Not (m_Maps(i) Is Nothing) Then
                    m_Maps(i).Dump(sb_Dump, s_Caption)
                    s_Caption = String.Empty
                End If
            Next i
            sb_Dump.AppendLine("</table><p></p>")
        End If
    End Sub
#End Region ' Interface

End Class
