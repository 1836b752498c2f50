' Stand-in for the mind-mapping host: its event registry and the event sinks it fires.

Namespace Mindjet.MindManager.Interop

    Public Class EventManager

        Private ReadOnly l__Sinks As New List(Of [Event])

        Friend Sub New()
        End Sub

        Public Function AddDocumentEvent(EventFlag As Integer, BeforeEvent As Boolean, AfterEvent As Boolean) As [Event]
            Return f_AddSink(EventFlag, BeforeEvent, AfterEvent)
        End Function

        Public Function AddUserInterfaceEvent(EventFlag As Integer, BeforeEvent As Boolean, AfterEvent As Boolean) As [Event]
            Return f_AddSink(EventFlag, BeforeEvent, AfterEvent)
        End Function

        Private Function f_AddSink(ByVal i_EventFlag As Integer, ByVal b_Before As Boolean, ByVal b_After As Boolean) As [Event]
            Dim m_Sink As New [Event](i_EventFlag, b_Before, b_After)
            l__Sinks.Add(m_Sink)
            Return m_Sink
        End Function

        ''' <summary>
        ''' Sinks are fired in the order they were registered. The list is copied first, so a
        ''' handler that registers a sink does not disturb this round.
        ''' </summary>
        Friend Sub Raise(ByVal e_EventFlag As MmEventFlag, ByVal e_Time As MmEventTime, ByVal o_Source As Object)
            For Each m_Sink As [Event] In l__Sinks.ToArray()
                If m_Sink.Enabled AndAlso m_Sink.Wants(e_EventFlag, e_Time) Then
                    m_Sink.RaiseFire(e_EventFlag, e_Time, o_Source)
                End If
            Next
        End Sub

    End Class

    Public Class [Event]

        Private ReadOnly i__EventFlag As Integer
        Private ReadOnly b__Before As Boolean
        Private ReadOnly b__After As Boolean

        Public Event Fire(eventFlag As Integer, time As MmEventTime, pSource As Object, ByRef pExtra As Object)

        Friend Sub New(ByVal i_EventFlag As Integer, ByVal b_Before As Boolean, ByVal b_After As Boolean)
            i__EventFlag = i_EventFlag
            b__Before = b_Before
            b__After = b_After
        End Sub

        Public Property Enabled As Boolean = True

        Friend Function Wants(ByVal e_EventFlag As MmEventFlag, ByVal e_Time As MmEventTime) As Boolean
            If (i__EventFlag And CInt(e_EventFlag)) = 0 Then Return False
            Return (e_Time = MmEventTime.mmEventTimeBefore AndAlso b__Before) OrElse
                   (e_Time = MmEventTime.mmEventTimeAfter AndAlso b__After)
        End Function

        ''' <summary>
        ''' Each handler is called on its own, so one that throws is reported and the others
        ''' still run.
        ''' </summary>
        Friend Sub RaiseFire(ByVal e_EventFlag As MmEventFlag, ByVal e_Time As MmEventTime, ByVal o_Source As Object)
            If FireEvent Is Nothing Then Return
            For Each d_Handler As FireEventHandler In FireEvent.GetInvocationList()
                Dim o_Extra As Object = Nothing
                Try
                    d_Handler.Invoke(CInt(e_EventFlag), e_Time, o_Source, o_Extra)
                Catch ex As Exception
                    p_ReportHandlerError(e_EventFlag.ToString() & " " & e_Time.ToString(), ex)
                End Try
            Next
        End Sub

    End Class

End Namespace
