' Registers MindManager idle, document and object events and routes each one to a handler in this
' module. A single module-wide token records which handler is running, so most handlers check that
' it is free, take it, do their work and then release it. Their catch blocks release it only if
' they still hold it. The idle handler runs one-time startup work and then a single pending action
' from the deferred buffer: a topic to select or a file to open. p_CreateEvents must run before
' the enable, suspend and restore helpers can have any effect, and p_DestroyEvents disables and
' drops every event, clears the token and empties the buffer.
Imports Mindjet
Imports Mindjet.MindManager.Interop
Imports System.Security.Permissions
Imports System.IO
Imports System.Reflection

Module Events

''' <summary>
''' Values run from 0 to 7 in steps of one, and aeh_None (0) means no handler holds the token;
''' f_GetEventHandlerAsString reports the member name in diagnostics.
''' </summary>
Friend Enum enumActiveEventHandlers As Integer

    aeh_None = 0
    aeh_Idle = aeh_None + 1
    aeh_DocActivated = aeh_Idle + 1
    aeh_DocClosing = aeh_DocActivated + 1
    aeh_ObjectAdded = aeh_DocClosing + 1
    aeh_ObjectDeleted = aeh_ObjectAdded + 1
    aeh_BeforeObjectModified = aeh_ObjectDeleted + 1
    aeh_AfterObjectModified = aeh_BeforeObjectModified + 1

End Enum

''' <summary>
''' Holds the re-entrancy token; a handler that sees a value other than aeh_None skips its work, and
''' no lock guards this field.
''' </summary>
Private e_ActiveEventHandler As enumActiveEventHandlers = enumActiveEventHandlers.aeh_None

''' <summary>
''' Each field is wired to its handler through a Handles clause and stays Nothing if its
''' registration failed, which is why the enable helpers check for Nothing before touching Enabled.
''' </summary>
Private WithEvents m_EventIdle As [Event] = Nothing
Private WithEvents m_EventDocActivated As [Event] = Nothing
Private WithEvents m_EventDocClosing As [Event] = Nothing
Private WithEvents m_EventSelectionChanged As [Event] = Nothing
Private WithEvents m_EventBeforeObjectModified As [Event] = Nothing
Private WithEvents m_EventAfterObjectModified As [Event] = Nothing
Private WithEvents m_EventObjectAdded As [Event] = Nothing
Private WithEvents m_EventObjectDeleted As [Event] = Nothing

Private j_SplashTimer As Long = 0
Private Const J_SplashHold As Long = 12

''' <summary>
''' Holds at most one pending selection and one pending file path; p_ProcessDeferredActions consumes
''' them on idle, the selection first.
''' </summary>
Private m__DeferredSelection As Topic = Nothing
Private s__DeferredDocument As String = String.Empty

''' <summary>
''' Each registration has its own Try, so one failure is reported and leaves only that field Nothing
''' while the other events still register.
''' </summary>
Friend Sub p_CreateEvents()

    Dim E_EventFlag As Integer

    'Set up the application Idle event
    Try
        E_EventFlag = MmEventFlag.mmEventFlagIdle
        ' Idle is a user-interface event and is requested only for the after phase.
        m_EventIdle = ConnectFunctions.m_MindManager.Events.AddUserInterfaceEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=False,
                                                    AfterEvent:=True)
    Catch ex As Exception
        Commons.p_HandleError("While registering mmEventFlagIdle", , ex)
        m_EventIdle = Nothing
    End Try

    'Set up the End Document Activate event
    Try
        E_EventFlag = MmEventFlag.mmEventFlagDocumentActivated
        m_EventDocActivated = ConnectFunctions.m_MindManager.Events.AddDocumentEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=False,
                                                    AfterEvent:=True)
    Catch ex As Exception
        Commons.p_HandleError("While registering mmEventFlagDocumentActivated", , ex)
        m_EventDocActivated = Nothing
    End Try

    'Set up the Document Closing event
    Try
        E_EventFlag = MmEventFlag.mmEventFlagDocumentClosed
        ' Closing is hooked in the before phase, so the handler runs while the document is still
        ' open and can still be checked and removed from o_G.Maps.
        m_EventDocClosing = ConnectFunctions.m_MindManager.Events.AddDocumentEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=True,
                                                    AfterEvent:=False)
    Catch ex As Exception
        Commons.p_HandleError("While registering mmEventFlagDocumentClosed", , ex)
        m_EventDocClosing = Nothing
    End Try

    'Set up the Selection changed event
    Try
        E_EventFlag = MmEventFlag.mmEventFlagDocumentSelectionChanged
        m_EventSelectionChanged = ConnectFunctions.m_MindManager.Events.AddDocumentEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=False,
                                                    AfterEvent:=True)
    Catch ex As Exception
        Commons.p_HandleError("While registering mmEventFlagDocumentSelectionChanged", , ex)
        m_EventSelectionChanged = Nothing
    End Try

    'Set up the Object Modifed events
    Try
        E_EventFlag = MmEventFlag.mmEventFlagObjectModified
        ' Before and after modification are registered as two separate event objects with one
        ' flag, and they share one Try, so a failure in either clears both fields.
        m_EventBeforeObjectModified = ConnectFunctions.m_MindManager.Events.AddDocumentEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=True,
                                                    AfterEvent:=False)
        m_EventAfterObjectModified = ConnectFunctions.m_MindManager.Events.AddDocumentEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=False,
                                                    AfterEvent:=True)
    Catch ex As Exception
        Commons.p_HandleError("While registering mmEventFlagObjectModified", , ex)
        m_EventBeforeObjectModified = Nothing
        m_EventAfterObjectModified = Nothing
    End Try

    'Set up the object-added event
    Try
        E_EventFlag = MmEventFlag.mmEventFlagObjectAdded
        m_EventObjectAdded = ConnectFunctions.m_MindManager.Events.AddDocumentEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=False,
                                                    AfterEvent:=True)
    Catch ex As Exception
        Commons.p_HandleError("While registering mmEventFlagObjectAdded", , ex)
        m_EventObjectAdded = Nothing
    End Try

    'Set up the object-deleted event
    Try
        E_EventFlag = MmEventFlag.mmEventFlagObjectDeleted
        ' Deletion is hooked in the before phase, so the deleted object can still be converted and
        ' read in the handler.
        m_EventObjectDeleted = ConnectFunctions.m_MindManager.Events.AddDocumentEvent(EventFlag:=E_EventFlag,
                                                    BeforeEvent:=True,
                                                    AfterEvent:=False)
    Catch ex As Exception
        Commons.p_HandleError("While registering mmEventFlagObjectDeleted", , ex)
        m_EventObjectDeleted = Nothing
    End Try

    '---Prep the deferred-processing dictionary
    p_CreateDeferredBuffer()

End Sub

''' <summary>
''' Disables the document and topic events before dropping them, then clears the token
''' unconditionally so a handler stopped mid-work cannot leave it held.
''' </summary>
Friend Sub p_DestroyEvents()

    'Kill the events in order to avoid muliple fires
    'This makes the whole thing non-recoverable, so we'll
    'worry about that when plugin re-install occurs using
    'the Connect object
    f_EnableDocumentEvents(b_Enable:=False)
    f_EnableTopicEvents(b_Enable:=False)

    ' The idle event is not covered by the two enable helpers above, so it is disabled only here
    ' through p_DestroyEvent.
    p_DestroyEvent(m_EventIdle)
    p_DestroyEvent(m_EventDocActivated)
    p_DestroyEvent(m_EventDocClosing)
    p_DestroyEvent(m_EventSelectionChanged)
    p_DestroyEvent(m_EventBeforeObjectModified)
    p_DestroyEvent(m_EventAfterObjectModified)
    p_DestroyEvent(m_EventObjectAdded)
    p_DestroyEvent(m_EventObjectDeleted)

    'clear the event handler
    p_ReleaseEventHandler()

    'Release the deferred-processing framework
    p_DestroyDeferredBuffer()

End Sub

''' <summary>
''' ByRef so the caller's module field itself becomes Nothing; a field that is already Nothing is
''' left alone.
''' </summary>
Private Sub p_DestroyEvent(ByRef m_Event As [Event])

    If m_Event IsNot Nothing Then
        m_Event.Enabled = False
        m_Event = Nothing
    End If

End Sub

''' <summary>
''' Sets document, topic and idle events to the same state and ignores the previous states the
''' helpers return.
''' </summary>
Friend Sub p_EnableAllEvents(ByVal b_Enable As Boolean)
    f_EnableDocumentEvents(b_Enable:=b_Enable)
    f_EnableTopicEvents(b_Enable:=b_Enable)
    f_EnableIdleEvents(b_Enable)
End Sub

''' <summary>
''' b_Events receives True if any document event was enabled before; pass the same variable to
''' p_RestoreDocumentEvents.
''' </summary>
Friend Sub p_SuspendDocumentEvents(ByRef b_Events As Boolean)
    b_Events = f_EnableDocumentEvents(b_Enable:=False)
End Sub
''' <summary>
''' Restores all document events to one value, so if DocActivated was on and DocClosing off, suspend
''' yields True and restore turns both on.
''' </summary>
Friend Sub p_RestoreDocumentEvents(ByRef b_Events As Boolean)
    f_EnableDocumentEvents(b_Enable:=b_Events)
End Sub
''' <summary>
''' Returns the OR of the previous Enabled values, so the result is True if at least one event was
''' on, and False when neither event exists.
''' </summary>
Private Function f_EnableDocumentEvents(ByVal b_Enable As Boolean) As Boolean
    f_EnableDocumentEvents = False
    If m_EventDocActivated IsNot Nothing Then
        f_EnableDocumentEvents = f_EnableDocumentEvents Or m_EventDocActivated.Enabled
        m_EventDocActivated.Enabled = b_Enable
    End If
    If m_EventDocClosing IsNot Nothing Then
        f_EnableDocumentEvents = f_EnableDocumentEvents Or m_EventDocClosing.Enabled
        m_EventDocClosing.Enabled = b_Enable
    End If
End Function

''' <summary>
''' Works like the document pair but also covers the selection-changed event, which
''' f_EnableTopicEvents groups with the object events.
''' </summary>
Friend Sub p_SuspendTopicEvents(ByRef b_Events As Boolean)
    b_Events = f_EnableTopicEvents(b_Enable:=False)
End Sub
Friend Sub p_RestoreTopicEvents(ByRef b_Events As Boolean)
    f_EnableTopicEvents(b_Enable:=b_Events)
End Sub
''' <summary>
''' Returns True if any of the five topic-level events was enabled before the call; events that are
''' Nothing add nothing to the result.
''' </summary>
Private Function f_EnableTopicEvents(ByVal b_Enable As Boolean) As Boolean
    f_EnableTopicEvents = False
    If m_EventBeforeObjectModified IsNot Nothing Then
        f_EnableTopicEvents = f_EnableTopicEvents Or m_EventBeforeObjectModified.Enabled
        m_EventBeforeObjectModified.Enabled = b_Enable
    End If
    If m_EventAfterObjectModified IsNot Nothing Then
        f_EnableTopicEvents = f_EnableTopicEvents Or m_EventAfterObjectModified.Enabled
        m_EventAfterObjectModified.Enabled = b_Enable
    End If
    If m_EventObjectAdded IsNot Nothing Then
        f_EnableTopicEvents = f_EnableTopicEvents Or m_EventObjectAdded.Enabled
        m_EventObjectAdded.Enabled = b_Enable
    End If
    If m_EventObjectDeleted IsNot Nothing Then
        f_EnableTopicEvents = f_EnableTopicEvents Or m_EventObjectDeleted.Enabled
        m_EventObjectDeleted.Enabled = b_Enable
    End If
    If m_EventSelectionChanged IsNot Nothing Then
        f_EnableTopicEvents = f_EnableTopicEvents Or m_EventSelectionChanged.Enabled
        m_EventSelectionChanged.Enabled = b_Enable
    End If
End Function

''' <summary>
''' Returns the idle event's previous Enabled value, or False if the event was never registered.
''' </summary>
Friend Function f_EnableIdleEvents(ByVal b_Enable As Boolean) As Boolean
    f_EnableIdleEvents = False
    If m_EventIdle IsNot Nothing Then
        f_EnableIdleEvents = f_EnableIdleEvents Or m_EventIdle.Enabled
        m_EventIdle.Enabled = b_Enable
    End If
End Function

Friend Function f_GetEventHandlerAsString() As String

    f_GetEventHandlerAsString = e_ActiveEventHandler.ToString()

End Function

''' <summary>
''' True only when no handler holds the token.
''' </summary>
Friend Function f_IsEventHandlerFree() As Boolean

    Return e_ActiveEventHandler = enumActiveEventHandlers.aeh_None

End Function

''' <summary>
''' Takes the token without checking it, so callers first test f_IsEventHandlerFree.
''' </summary>
Friend Sub p_TakeEventHandler(ByVal e_NewHandler As enumActiveEventHandlers)

    e_ActiveEventHandler = e_NewHandler

End Sub

''' <summary>
''' Combines the check and the take: it returns False and leaves the token unchanged if another
''' handler holds it.
''' </summary>
Friend Function f_TakeEventHandler(ByVal e_NewHandler As enumActiveEventHandlers) As Boolean

    If e_ActiveEventHandler <> enumActiveEventHandlers.aeh_None Then
        Return False
    Else
        e_ActiveEventHandler = e_NewHandler
        Return True
    End If

End Function

''' <summary>
''' With the default argument the token is cleared whatever it holds. With a specific value it is
''' cleared only if that value holds the token, so a catch block cannot free a token another handler
''' owns.
''' </summary>
Friend Sub p_ReleaseEventHandler(Optional ByVal e_This As enumActiveEventHandlers = enumActiveEventHandlers.aeh_None)

    If e_This = enumActiveEventHandlers.aeh_None Then
        'unconditional release
        e_ActiveEventHandler = enumActiveEventHandlers.aeh_None
    Else
        If e_ActiveEventHandler = e_This Then
            e_ActiveEventHandler = enumActiveEventHandlers.aeh_None
        End If
    End If

End Sub

''' <summary>
''' Runs only when the token is free and holds aeh_Idle throughout, so events raised by its own work
''' skip their handlers.
''' </summary>
Friend Sub m_EventIdle_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventIdle.Fire

    'These controls are potentially available upon each application
    '   idle event. Arbitration must be done with extreme care.
    '   idle events submitted by this app while it's doing work
    '   MUST be discarded.
    Try
        If f_IsEventHandlerFree() Then

            p_TakeEventHandler(enumActiveEventHandlers.aeh_Idle)

            'the splash screen needs to be notified whether one should be shown
            '   at startup. This is the initial "hook" used to trigger this check
            If b_StartupComplete = TriState.False Then
                ' While startup is incomplete, the first idle event shows the splash (modal, if
                ' the options allow it) and runs the per-user install; b_StartupComplete then
                ' becomes True so this runs once.
                p_ModalSplash(False, False)

                o_G.PerUserInit.Install(False)
                ' If the install does not report Ready, its status message is shown to the user,
                ' and startup is still marked complete.
                If o_G.PerUserInit.Ready = False Then
                    MsgBox(o_G.PerUserInit.StatusMessage, MsgBoxStyle.Exclamation, My.Resources.T_AppNameLong)
                End If

                b_StartupComplete = TriState.True
            Else
                If b_StartupComplete = TriState.True Then

                End If
            End If

            ' Carries out at most one deferred action for each idle event.
            p_ProcessDeferredActions()

            'Make sure the RMPane is first in the window system
            '   if it's newly summoned
            If o_G.HasRMPane() Then
                ' A pane that has just become visible gets a document-activated notification for
                ' the active map.
                If o_G.RMPane.NewlyVisible Then
                    o_G.RMPane.Notify(o_G.Maps.ActiveMap, clsMap.enumMapNotification.edn_DocumentActivated, Nothing)
                End If
            End If

            'Save incremental asset dictionary extensions
            o_G.AssetDictionaries.SaveIfScheduled(False)

            ' Reached only when every step above succeeded; otherwise the catch below releases the
            ' token.
            p_ReleaseEventHandler()

        End If

    Catch ex As Exception

        If o_G.Diagnostic.Events Then
            o_G.Diagnostic.Append(Commons.f_GetExceptionText(ex, "m_EventIdle_Fire(Catch) = "))
        End If
        ' Releases only if the idle handler still holds the token.
        p_ReleaseEventHandler(enumActiveEventHandlers.aeh_Idle)

    End Try

End Sub

Friend Sub m_EventObjectAdded_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventObjectAdded.Fire

    Dim m_DocumentObject As DocumentObject

    Try
        ' Only the after phase is handled; pSource is converted to a DocumentObject and ignored if
        ' that returns Nothing.
        If time = MmEventTime.mmEventTimeAfter Then

            m_DocumentObject = f_ObjectToDocumentObject(pSource)
            If m_DocumentObject IsNot Nothing Then
                ' Topic and relationship additions both take and release the token, and only the
                ' relationship branch logs when another handler holds it.
                Select Case m_DocumentObject.Type

                    Case MmDocumentObjectType.mmDocumentObjectTypeTopic

                        If f_IsEventHandlerFree() Then
                            p_TakeEventHandler(enumActiveEventHandlers.aeh_ObjectAdded)

                            p_ReleaseEventHandler()
                        End If
                        Exit Select

                    Case MmDocumentObjectType.mmDocumentObjectTypeRelationship

                        If f_IsEventHandlerFree() Then
                            p_TakeEventHandler(enumActiveEventHandlers.aeh_ObjectAdded)

                            p_ReleaseEventHandler()
                        Else
                            If o_G.Diagnostic.Events Then
                                o_G.Diagnostic.Append("m_EventObjectAdded_Fire() blocked by " & f_GetEventHandlerAsString())
                            End If
                        End If

                End Select
                m_DocumentObject = Nothing

            End If 'm_DocumentObject IsNot Nothing

        End If 'm_EventObjectAdded_Fire.Time = mmEventTimeAfter
    Catch ex As Exception

        If o_G.Diagnostic.Events Then
            o_G.Diagnostic.Append(Commons.f_GetExceptionText(ex, "m_EventObjectAdded_Fire(Catch) = "))
        End If
        p_ReleaseEventHandler(enumActiveEventHandlers.aeh_ObjectAdded)

    End Try

End Sub

Friend Sub m_EventObjectDeleted_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventObjectDeleted.Fire

    Dim m_DocumentObject As DocumentObject

    Try
        ' Only the before phase is handled, while the object still exists.
        If time = MmEventTime.mmEventTimeBefore Then

            If m_EventBeforeObjectModified IsNot Nothing Then
                ' Turns off before-modification events during a deletion; the after-modification
                ' handler turns them back on.
                m_EventBeforeObjectModified.Enabled = False
            End If

            If f_IsEventHandlerFree() Then

                p_TakeEventHandler(enumActiveEventHandlers.aeh_ObjectDeleted)

                ' The conversion runs while the token is held, and the catch below frees it if
                ' this throws.
                m_DocumentObject = f_ObjectToDocumentObject(pSource)
                If m_DocumentObject IsNot Nothing Then
                    Select Case m_DocumentObject.Type

                        Case MmDocumentObjectType.mmDocumentObjectTypeTopic

                        Case MmDocumentObjectType.mmDocumentObjectTypeRelationship

                    End Select
                    m_DocumentObject = Nothing
                End If

                p_ReleaseEventHandler()

            Else
                If o_G.Diagnostic.Events Then
                    o_G.Diagnostic.Append("m_EventObjectDeleted_Fire() blocked by " & f_GetEventHandlerAsString())
                End If
            End If

        End If
    Catch ex As Exception

        If o_G.Diagnostic.Events Then
            o_G.Diagnostic.Append(Commons.f_GetExceptionText(ex, "m_EventObjectDeleted_Fire(Catch) = "))
        End If
        p_ReleaseEventHandler(enumActiveEventHandlers.aeh_ObjectDeleted)

    End Try

End Sub

''' <summary>
''' Takes no token, so it runs even while another handler is busy; its catch releases
''' aeh_BeforeObjectModified only if that value holds the token.
''' </summary>
Friend Sub m_EventBeforeObjectModified_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventBeforeObjectModified.Fire

    'This routine gets called repeatedly many 100X in a row. Must exercise particular caution here.

    f_Random()

    Dim m_DocumentObject As DocumentObject

    ' This conversion is outside the Try, so an exception here reaches the caller instead of the
    ' catch.
    m_DocumentObject = f_ObjectToDocumentObject(pSource)

    Try

        If m_DocumentObject IsNot Nothing Then

            Select Case m_DocumentObject.Type

                Case MmDocumentObjectType.mmDocumentObjectTypeTopic

                    Exit Select

                Case MmDocumentObjectType.mmDocumentObjectTypeRelationship

            End Select
            m_DocumentObject = Nothing
        End If

    Catch ex As Exception

        'This area may recurse upon exceptions
        p_ReleaseEventHandler(enumActiveEventHandlers.aeh_BeforeObjectModified)
        Exit Sub

    End Try

End Sub


''' <summary>
''' Takes no token; for a topic it notifies the map that owns the topic's document with a
''' data-modified notification and the topic.
''' </summary>
Friend Sub m_EventAfterObjectModified_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventAfterObjectModified.Fire

    Dim m_DocumentObject As DocumentObject

    m_DocumentObject = f_ObjectToDocumentObject(pSource)

    Try

        If m_DocumentObject IsNot Nothing Then

            Select Case m_DocumentObject.Type

                Case MmDocumentObjectType.mmDocumentObjectTypeTopic
                    o_G.Maps(m_DocumentObject.Document, True).Notify(clsMap.enumMapNotification.edn_DataModified, CType(m_DocumentObject, Topic))

            End Select
            m_DocumentObject = Nothing
        End If

        ' Re-enables before-modification events after every after event, even when pSource is not
        ' a document object, undoing the disable done by the deletion handler.
        m_EventBeforeObjectModified.Enabled = True

    Catch ex As Exception

        'This area may recurse upon exceptions
        p_ReleaseEventHandler(enumActiveEventHandlers.aeh_AfterObjectModified)
        Exit Sub

    End Try

End Sub

''' <summary>
''' Notifies only maps that o_G.Maps already contains, and takes no token.
''' </summary>
Private Sub m_EventSelectionChanged_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventSelectionChanged.Fire

    Dim m_Document As Document = f_ObjectToDocument(pSource)

    Try

        If m_Document IsNot Nothing Then

            If o_G.Maps.ContainsDocument(m_Document) Then

                If o_G.Diagnostic.Events Then
                    o_G.Diagnostic.Append("m_EventSelectionChanged.Fire() received")
                End If

                ' Passes no topic; the map works out the new selection itself.
                o_G.Maps(m_Document, True).Notify(clsMap.enumMapNotification.edn_SelectionModified, Nothing)

            End If
        Else
            If o_G.Diagnostic.Events Then
                o_G.Diagnostic.Append("m_EventSelectionChanged.Fire() did not post document object")
            End If
        End If

    Catch ex As Exception
        'This area may recurse upon exceptions

        If o_G.Diagnostic.Events Then
            o_G.Diagnostic.Append(Commons.f_GetExceptionText(ex, "m_EventSelectionChanged_Fire(Catch) = "))
        End If

    End Try
    m_Document = Nothing

End Sub

''' <summary>
''' Converts the source to a Document and hands it to p_HandleDocumentActivation, which arbitrates
''' the token.
''' </summary>
Friend Sub p_EventDocActivated_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventDocActivated.Fire

    Dim m_Document As Document
    Try

        m_Document = f_ObjectToDocument(pSource)

        If m_Document IsNot Nothing Then

            p_HandleDocumentActivation(m_Document)

            m_Document = Nothing

        End If

    Catch ex As Exception
        'This area may recurse upon exceptions
        Commons.p_HandleError("While activating a document",
                            "p_EventDocActivated_Fire(Catch)",
                            ex)

    End Try

End Sub

''' <summary>
''' Friend so other code can start activation; if another handler holds the token, the activation is
''' skipped without a message.
''' </summary>
Friend Sub p_HandleDocumentActivation(ByVal m_Document As Document)

    If f_IsEventHandlerFree() Then

        p_TakeEventHandler(enumActiveEventHandlers.aeh_DocActivated)

        Try

            p_ActivateDocument(m_Document:=m_Document)

            p_ReleaseEventHandler()

        Catch ex As Exception
            Commons.p_HandleError("While activating a document",
                                "p_HandleDocumentActivation(Catch)",
                                ex)

            p_ReleaseEventHandler(enumActiveEventHandlers.aeh_DocActivated)

        End Try

    End If

End Sub

''' <summary>
''' Takes no token itself, so callers other than p_HandleDocumentActivation are not arbitrated;
''' invalid or Nothing documents are ignored.
''' </summary>
Friend Sub p_ActivateDocument(ByVal m_Document As Document)

    If m_Document IsNot Nothing Then

        If f_IsDocumentValid(m_Document) Then
            o_G.Maps.ActivateDocument(m_Document)

        End If
    End If

End Sub

''' <summary>
''' Removes a valid closing document from o_G.Maps while holding aeh_DocClosing; if the token is
''' busy, the removal is skipped.
''' </summary>
Friend Sub p_EventDocClosing_Fire(ByVal eventFlag As Integer, ByVal time As MmEventTime, ByVal pSource As Object, ByRef pExtra As Object) Handles m_EventDocClosing.Fire
    Dim m_Document As Document
    Try
        m_Document = f_ObjectToDocument(pSource)

        If m_Document IsNot Nothing Then

            If f_IsEventHandlerFree() Then

                p_TakeEventHandler(enumActiveEventHandlers.aeh_DocClosing)

                If f_IsDocumentValid(m_Document) Then

                    o_G.Maps.RemoveDocument(m_Document)

                End If

                p_ReleaseEventHandler()

            End If
            m_Document = Nothing

        End If

    Catch ex As Exception
        'This area may recurse upon exceptions

        Commons.p_HandleError("While closing document",
                            "p_EventDocClosing_Fire(Catch)",
                            ex)

        p_ReleaseEventHandler(enumActiveEventHandlers.aeh_DocClosing)

    End Try

End Sub

''' <summary>
''' Shows the splash when either option is set or b_Force is True; ShowDialog blocks until it
''' closes, and while the idle handler calls this, the token stays held.
''' </summary>
Friend Sub p_ModalSplash(ByVal b_Force As Boolean, ByVal b_ShowAsAboutDialogue As Boolean)

    If o_G.Options.ShowSplash = True Or o_G.Options.ForceSplash = True Or b_Force Then
        o_G.frmSplash.b__ShowAsAboutDialogue = b_ShowAsAboutDialogue
        o_G.frmSplash.ShowDialog()
    End If

End Sub

''' <summary>
''' Clears both pending actions; p_DestroyDeferredBuffer below does the same.
''' </summary>
Friend Sub p_CreateDeferredBuffer()

    m__DeferredSelection = Nothing
    s__DeferredDocument = String.Empty

End Sub
Private Sub p_DestroyDeferredBuffer()

    m__DeferredSelection = Nothing
    s__DeferredDocument = String.Empty

End Sub

''' <summary>
''' Replaces any selection still pending; the topic is selected on the next idle event.
''' </summary>
Friend Sub p_SetDeferredSelection(ByVal m_Topic As Topic)
    m__DeferredSelection = m_Topic
End Sub

''' <summary>
''' Replaces any path still pending; an empty string means no file is waiting.
''' </summary>
Friend Sub p_SetDeferredDocument(ByVal s_FilePath As String)
    s__DeferredDocument = s_FilePath
End Sub

''' <summary>
''' Handles one action for each call, selection first; if both are set, the file opens on a later
''' idle event.
''' </summary>
Private Sub p_ProcessDeferredActions()

    If m__DeferredSelection IsNot Nothing Then
        Try
            ' Errors while selecting are discarded, and the selection is cleared anyway, so a
            ' failed selection is never retried.
            m__DeferredSelection.SelectOnly()
            m__DeferredSelection.SnapIntoView()
        Catch ex As Exception
        End Try

        m__DeferredSelection = Nothing

        Exit Sub
    End If

    If s__DeferredDocument.Length > 0 Then
        Try
            ' A path to a file that no longer exists is dropped without a message.
            If IO.File.Exists(s__DeferredDocument) Then
                ' The file opens read-only and is activated at once.
                m_MindManager.Documents.Open(FileName:=s__DeferredDocument,
                                             ReadOnly_:=True).Activate()
            End If
        Catch ex As Exception
            Commons.p_HandleError(s_Context:="While opening " & s__DeferredDocument,
                               s_Message:="Exception",
                               o_Ex:=ex)
        End Try

        s__DeferredDocument = String.Empty

        Exit Sub
    End If

End Sub

End Module
