''' <summary>
''' The links of one subscriber. The list is allocated only when DocLinks is first read.
''' </summary>
Friend Class clsDocLinks

#Region "Class Attributes"
    Friend Sub New(ByVal i_SubscriberID As Integer, ByVal e_DefaultDocType As Commons.enumDocumentType)
        i__SubscriberID = i_SubscriberID
        e__DefaultDocType = e_DefaultDocType
    End Sub

    Friend Sub Destroy()
        If o__DocLinks IsNot Nothing Then
            For index As Integer = 0 To o__DocLinks.Count - 1
                o__DocLinks.Item(index).Destroy()
                o__DocLinks.Item(index) = Nothing
            Next index
            o__DocLinks.Clear()
            o__DocLinks = Nothing
        End If
    End Sub

#End Region 'Class Attributes

#Region "Accessors"
    ''' <summary>
    ''' Checks without allocating the list, unlike DocLinks.
    ''' </summary>
    Friend ReadOnly Property HasDocLinks() As Boolean
        Get
            Dim b_Returned As Boolean = False
            If o__DocLinks IsNot Nothing Then
                b_Returned = o__DocLinks.Count > 0
            End If
            Return b_Returned
        End Get
    End Property

    Friend ReadOnly Property DocLinks() As List(Of clsDocLink)
        Get
            'data allocated if needed
            If o__DocLinks Is Nothing Then
                o__DocLinks = New List(Of clsDocLink)
            End If
            Return o__DocLinks
        End Get
    End Property

#End Region 'Accessors

#Region "Mutators"
    ''' <summary>
    ''' Empty URLs and URLs f_ParseURL rejects are ignored. A local directory adds a Mask link for
    ''' the folder plus a Derived link for each matching file directly inside it. A local map adds
    ''' one Named link, and any other type adds nothing.
    ''' </summary>
    Friend Sub Add(ByVal s_Url As String, ByVal e_Action As clsDocLink.enumDocLinkAction)
        'if a mask, then add all files
        ' otherwise add the individual file
        If s_Url.Length > 0 Then
            Dim s_DocFolder As String = String.Empty '<--- if directory, this is it plus appropriate file mask, otherwise ignored
            Dim e_DocType As Commons.enumDocumentType = Commons.enumDocumentType.edt_None

            If f_ParseURL(s_Url, Nothing, True, s_DocFolder, e_DocType, Nothing) Then
                'set up the link to the parent folder
                If e_DocType = Commons.enumDocumentType.edt_LocalDirectory Then
                    p_Add(s_DocFolder, clsDocLink.enumDocLinkType.dlt_Mask, e_Action)
                    Try
                        'add all of the appropriate doc type files found in the sub-folder
                        '   add masks as links to their parent folders
                        Dim s_FileMask As String = f_MaskFromDocumentType(e__DefaultDocType)

                        ' With no mask for the default document type, only the folder link is
                        ' added.
                        If s_FileMask.Length > 0 Then '<--- filter otherwise, we find everything
                            For Each o_File As System.IO.FileInfo In New System.IO.DirectoryInfo(s_DocFolder).GetFiles(s_FileMask, System.IO.SearchOption.TopDirectoryOnly)
                                p_Add(o_File.FullName, clsDocLink.enumDocLinkType.dlt_Derived, e_Action)
                            Next o_File
                        End If
                    Catch ex As Exception
                        ' The mask link and any files added before the failure stay in the list.
                        p_HandleError("In clsDocLinks.Add()", "Exception", ex)
                    End Try
                ElseIf e_DocType = Commons.enumDocumentType.edt_LocalMap Then
                    p_Add(s_DocFolder, clsDocLink.enumDocLinkType.dlt_Named, e_Action)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A URL already present, compared case-insensitively, keeps its type and only gets the action
    ''' through the Action setter, so no duplicates are made.
    ''' </summary>
    Private Sub p_Add(ByVal s_Url As String, ByVal e_Type As clsDocLink.enumDocLinkType, ByVal e_Action As clsDocLink.enumDocLinkAction)
        Dim i_Index As Integer = f_GetIndex(s_Url)
        ' N_NoIndex is the "not found" value from f_GetIndex.
        If i_Index = N_NoIndex Then
            'add it
            DocLinks.Add(New clsDocLink(i__SubscriberID, s_Url, e_Type, e_Action))
        Else
            'just set the action
            DocLinks.Item(i_Index).Action = e_Action
        End If
    End Sub

    ''' <summary>
    ''' Each link accepts or ignores the action according to the rules in clsDocLink.Action.
    ''' </summary>
    Friend Sub AddActions(ByVal e_Action As clsDocLink.enumDocLinkAction, ByVal b_ApplyNow As Boolean)
        If HasDocLinks Then
            'queue up the requested action for all doc links
            For index As Integer = 0 To DocLinks.Count - 1
                DocLinks.Item(index).Action = e_Action
            Next index

            'Finalize any links at the final state
            If b_ApplyNow Then
                ApplyActions()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Apply subscribes links in a load state and turns Unload links into Delete, and those are
    ''' then removed.
    ''' </summary>
    Friend Sub ApplyActions()
        If HasDocLinks Then
            'clean up any records at the final state (apply or delete)
            For index As Integer = 0 To DocLinks.Count - 1
                DocLinks.Item(index).Action = clsDocLink.enumDocLinkAction.dla_Apply
            Next index
            Dim b_KeepChecking As Boolean = True
            While b_KeepChecking
                b_KeepChecking = False
                For index As Integer = 0 To DocLinks.Count - 1
                    If DocLinks.Item(index).Action = clsDocLink.enumDocLinkAction.dla_Delete Then
                        DocLinks.Item(index).Destroy()
                        DocLinks.Item(index) = Nothing
                        ' RemoveAt shifts later indices, so the scan restarts after every removal
                        ' and runs until a full pass removes nothing.
                        DocLinks.RemoveAt(index)
                        b_KeepChecking = True
                        Exit For
                    End If
                Next index
            End While
        End If
    End Sub

    Private Function f_GetIndex(ByVal s_Url As String) As Integer
        'linear search for the index based on input URL
        Dim i_Returned As Integer = N_NoIndex
        If HasDocLinks Then
            For index As Integer = 0 To DocLinks.Count - 1
                ' Case-insensitive, so paths differing only in case share one link.
                If String.Compare(s_Url, DocLinks.Item(index).Url, True) = 0 Then
                    i_Returned = index
                    Exit For
                End If
            Next index
        End If
        Return i_Returned
    End Function
#End Region 'Mutators

#Region "Diagnostic"
    ''' <summary>
    ''' The header is printed only above the first link. Nothing is printed if the list was never
    ''' allocated.
    ''' </summary>
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder, ByVal s_Header As String)
        If o__DocLinks IsNot Nothing Then
            'use the internal function
            For Each o_Link As clsDocLink In o__DocLinks
                o_Link.Dump(sb_Dump, s_Header)
                s_Header = String.Empty 'we only print it on first entry
            Next o_Link
        End If
    End Sub

#End Region 'Diagnostic

#Region "Private"
    Private i__SubscriberID As Integer = 0      '<--- the subscriber for these links
    Private o__DocLinks As List(Of clsDocLink) = Nothing
    Private e__DefaultDocType As Commons.enumDocumentType = Commons.enumDocumentType.edt_None

#End Region 'Private

End Class
