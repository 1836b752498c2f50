''' <summary>
''' Collects timestamped, numbered diagnostic messages in memory and renders them as HTML-encoded
''' lines for a report. Three on/off switches (Events, Hyperlinks, MapReader) mark which categories
''' should be logged. Each change to a switch is itself recorded as a message. Reset clears the
''' messages and, unless asked to keep logging, turns all switches off.
''' </summary>
Friend Class clsDiagnostic

#Region "Constructor and Destructor"
    Friend Sub New()
        s__Messages = New List(Of String)
    End Sub

    Friend Sub Destroy()
        Reset()
        s__Messages = Nothing
    End Sub

    Friend Sub Reset(Optional ByVal b_KeepLogging As Boolean = False)
        If s__Messages IsNot Nothing Then s__Messages.Clear()
        ' Debug7 keeps the logging switches on, so its next dump shows the newer messages.
        If b_KeepLogging Then Return
        b__Events = False
        b__Hyperlinks = False
        b__MapReader = False
    End Sub

#End Region 'Constructor and Destructor

#Region "Logging Categories"
    Friend Property Events As Boolean
        Get
            Return b__Events
        End Get
        Set(ByVal value As Boolean)
            ' Only real changes are logged, and the message is appended before the flag is
            ' updated.
            If b__Events <> value Then
                Append(String.Format("clsDiagnostic.Events set to {0}", value.ToString))
            End If
            b__Events = value
        End Set
    End Property

    Friend Property Hyperlinks As Boolean
        Get
            Return b__Hyperlinks
        End Get
        Set(ByVal value As Boolean)
            If b__Hyperlinks <> value Then
                Append(String.Format("clsDiagnostic.Hyperlinks set to {0}", value.ToString))
            End If
            b__Hyperlinks = value
        End Set
    End Property

    Friend Property MapReader As Boolean
        Get
            Return b__MapReader
        End Get
        Set(ByVal value As Boolean)
            If b__MapReader <> value Then
                Append(String.Format("clsDiagnostic.MapReader set to {0}", value.ToString))
            End If
            b__MapReader = value
        End Set
    End Property

#End Region 'Logging Categories

#Region "Accessors"
    Friend ReadOnly Property HasMessages() As Boolean
        Get
            Return s__Messages.Count > 0
        End Get
    End Property

#End Region 'Accessors

#Region "Mutators"
    ''' <summary>
    ''' The Static counter lives per instance and survives Reset, so numbering keeps rising after a
    ''' clear. A seventh message at 14:03:07.1234 appears as "14:03:07.1234 #0007: text".
    ''' </summary>
    Friend Sub Append(ByVal s_Message As String)
        Static i_Count As Integer = 0
        i_Count += 1
        s__Messages.Add(String.Format("{0} #{1}: {2}", Format(Now, "HH:mm:ss.ffff"), Format(i_Count, "0000"), s_Message))
    End Sub

#End Region 'Mutators

#Region "Output API"
    ''' <summary>
    ''' Each message is HTML-encoded before &lt;br/&gt; is added, so message text cannot inject
    ''' markup into the dump.
    ''' </summary>
    Friend Sub Dump(ByRef sb_Dump As System.Text.StringBuilder)
        If s__Messages.Count > 0 Then
            For Each s_Message As String In s__Messages
                sb_Dump.AppendLine(String.Format("{0}<br/>", System.Web.HttpUtility.HtmlEncode(s_Message)))
            Next s_Message
        End If
    End Sub

#End Region 'Output API

#Region "Private"
    Private s__Messages As List(Of String) = Nothing

    'Log categories
    Private b__Events As Boolean = False
    Private b__Hyperlinks As Boolean = False
    Private b__MapReader As Boolean = False

#End Region 'Private

End Class
