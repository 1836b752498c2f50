''' <summary>
''' One link from a subscriber to a URL, with its type and pending action.
''' </summary>
Friend Class clsDocLink

    Friend Enum enumDocLinkType As Integer
        dlt_None = 0  'Unknown
        dlt_Named = 1 'direct connection to a specific doc
        dlt_Mask = 2 'Mask for additional links
        dlt_Derived = 3 'found through a dlt_Mask (so we know to disconnect it)
    End Enum

    Friend Enum enumDocLinkAction As Integer
        dla_None = 0 'No action required
        dla_Load = 1 'Call Subscription.Load if the source doc already exists
        dla_LoadAll = 2 'Children only; subscription loader sets it with each subscription
        dla_Reload = 3 'Call Subscription.Load and overwrite it if the source doc already exists
        dla_ReloadAll = 4 'Children only; subscription loader sets it with each subscription
        dla_Unload = 5 'Call Subscription.Unload if the source doc already exists
        dla_Delete = 6 'Call Subscription.Unsubscribe and delete it immediately
        dla_Apply = 7 'Call Subscription.Subscribe and create it if the source doc does not already exist
        dla_Ready = 8 'Data managed
    End Enum

#Region "Enumeration"
    ''' <summary>
    ''' Member values are the placeholder indices used by Dump. Header is {0} and the table columns
    ''' are {1} to {5}, so adding a member adds a column.
    ''' </summary>
    Private Enum enumDVN As Integer
        'header
        Header = 0

        'table header
        SourceDocID
        SourceDoc
        Type
        URL
        Action
    End Enum

#End Region 'Enumeration

#Region "Constructors and Destructor"
    Friend Sub New(ByVal i_SubscriberID As Integer, _
                   ByVal s_Url As String, _
                   ByVal e_Type As enumDocLinkType, _
                   ByVal e_Action As enumDocLinkAction)
        i__SubscriberID = i_SubscriberID
        e__Action = e_Action
        s__Url = s_Url
        e__Type = e_Type
    End Sub

    Friend Sub Destroy()
    End Sub

#End Region 'Constructors and Destructor

#Region "Properties"
    Friend Property Url As String
        Get
            Return s__Url
        End Get
        Set(ByVal value As String)
            s__Url = value
        End Set
    End Property

    Friend Property Type As enumDocLinkType
        Get
            Return e__Type
        End Get
        Set(ByVal value As enumDocLinkType)
            e__Type = value
        End Set
    End Property

    ''' <summary>
    ''' This is a state machine. Assigning the current value, or a value not listed for the current
    ''' state, leaves it unchanged. Delete and Apply are never left once reached.
    ''' </summary>
    Friend Property Action As enumDocLinkAction
        Get
            Return e__Action
        End Get
        Set(ByVal value As enumDocLinkAction)
            If value <> e__Action Then
                Select Case e__Action
                    Case enumDocLinkAction.dla_Delete, enumDocLinkAction.dla_Apply
                        'final state - nothing to be done
                        Exit Property

                    ' From a load state only Apply acts. Named and Derived links subscribe using
                    ' the pending load action.
                    Case enumDocLinkAction.dla_Load, enumDocLinkAction.dla_LoadAll, enumDocLinkAction.dla_Reload, enumDocLinkAction.dla_ReloadAll
                        'only Apply is acted upon
                        Select Case value
                            Case enumDocLinkAction.dla_Apply
                                Select Case Type
                                    Case enumDocLinkType.dlt_Named, enumDocLinkType.dlt_Derived
                                        Dim o_SD As clsSourceDoc = o_G.SourceDocs.Subscribe(i__SubscriberID, Url, e__Action, False)
                                        ' If Subscribe returns Nothing, the pending action is kept
                                        ' so a later Apply tries again.
                                        If o_SD IsNot Nothing Then
                                            e__Action = enumDocLinkAction.dla_Ready
                                        Else
                                            'leave it untouched!
                                            Exit Property
                                        End If
                                    ' A mask stands for a folder, not a document, so it becomes
                                    ' Ready without subscribing.
                                    Case enumDocLinkType.dlt_Mask
                                        e__Action = enumDocLinkAction.dla_Ready
                                End Select
                                Exit Property

                            Case Else
                                'no action
                                Exit Property
                        End Select

                    Case enumDocLinkAction.dla_Unload
                        'Can move to almost any Action based on selections IN the form
                        Select Case value
                            Case enumDocLinkAction.dla_Unload, enumDocLinkAction.dla_Delete
                                'no action - leave unchanged
                                Exit Property
                            ' Moves to Ready without calling Subscribe.
                            Case enumDocLinkAction.dla_Load, enumDocLinkAction.dla_LoadAll
                                'adding a document should move it to Ready state (maybe out of sync)
                                e__Action = enumDocLinkAction.dla_Ready
                            Case enumDocLinkAction.dla_Reload, enumDocLinkAction.dla_ReloadAll
                                e__Action = value
                            ' The link is marked Delete so that ApplyActions removes it from the
                            ' list.
                            Case enumDocLinkAction.dla_Apply
                                'if the document has already been deleted, then stop managing it
                                If Type = enumDocLinkType.dlt_Named Or Type = enumDocLinkType.dlt_Derived Then
                                    o_G.SourceDocs.Unsubscribe(i__SubscriberID, Url, enumDocLinkAction.dla_None)
                                End If
                                'the doc link will be cleaned up automatically by the calling routine
                                e__Action = enumDocLinkAction.dla_Delete
                        End Select

                    Case enumDocLinkAction.dla_Ready
                        'Can move to Reload, ReloadAll or Unload ONLY.
                        Select Case value
                            Case enumDocLinkAction.dla_Reload, enumDocLinkAction.dla_ReloadAll, enumDocLinkAction.dla_Unload
                                e__Action = value
                            Case Else
                                'no action - leave unchanged
                                Exit Property
                        End Select

                    ' None is never left through this setter. Only the constructor can give
                    ' another starting action.
                    Case enumDocLinkAction.dla_None
                        'We should only set it to Apply, Ready, or Unload (from the form calling for additional links)
                        Exit Property

                End Select
            End If
        End Set
    End Property

#End Region 'Properties

#Region "Diagnostic"
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder, ByVal s_Header As String)
        Dim s_Row As String = ""
        Dim s_TRs As String = ""
        Dim s_TDs() As String = {}

        'get the number of cells (see enumDVN)
        Dim i_TDCount As Integer = [Enum].GetValues(GetType(enumDVN)).Length - 1

        'setup the insert string
        s_TRs += "<tr>"
        For i_Col As Integer = 1 To i_TDCount
            s_TRs += "<td valign=""top"">" & "{" & i_Col.ToString & "}" & "</td>"
        Next i_Col
        s_TRs += "</tr>"

        'Header row spans all the cells
        s_Row = "<tr><td colspan=" & i_TDCount.ToString & ">{" & CInt(enumDVN.Header).ToString & "}</td></tr>" & vbCrLf & s_TRs

        'setup the data arrary with the right number of TDs
        ReDim s_TDs(i_TDCount)
        ' An empty header prints only the data row.
        If s_Header.Length > 0 Then
            s_TDs(enumDVN.Header) = String.Format("<b>{0}</b>", s_Header)

            'table header
            s_TDs(enumDVN.SourceDocID) = String.Format("<b>{0}</b>", "Source Doc ID")
            s_TDs(enumDVN.SourceDoc) = String.Format("<b>{0}</b>", "Source Doc")
            s_TDs(enumDVN.Type) = String.Format("<b>{0}</b>", "Type")
            s_TDs(enumDVN.URL) = String.Format("<b>{0}</b>", "Link URL")
            s_TDs(enumDVN.Action) = String.Format("<b>{0}</b>", "Action")
            sb_Dump.AppendLine(String.Format(s_Row, s_TDs))
        End If

        'And now default the data view
        For i_TD As Integer = 0 To i_TDCount
            s_TDs(i_TD) = "&nbsp;"
        Next i_TD
        s_TDs(enumDVN.SourceDocID) = String.Format("{0}", i__SubscriberID.ToString)
        ' A source doc must exist for i__SubscriberID.
        s_TDs(enumDVN.SourceDoc) = String.Format("{0}", o_G.SourceDocs(i__SubscriberID).FilePath)
        s_TDs(enumDVN.Type) = String.Format("{0}", e__Type.ToString)
        s_TDs(enumDVN.URL) = String.Format("{0}", s__Url)
        s_TDs(enumDVN.Action) = String.Format("{0}", e__Action.ToString)
        sb_Dump.AppendLine(String.Format(s_TRs, s_TDs))
    End Sub

#End Region 'Diagnostic

#Region "Private"
    Private i__SubscriberID As Integer = 0      '<--- Source docs data index
    Private s__Url As String = String.Empty
    Private e__Action As enumDocLinkAction = enumDocLinkAction.dla_None
    Private e__Type As enumDocLinkType = enumDocLinkType.dlt_None
#End Region 'Private

End Class
