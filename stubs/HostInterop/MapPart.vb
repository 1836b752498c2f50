' Stand-in for the mind-mapping host: a map-part handler. The add-in declares one to handle its
' events but never receives one from the host, so the stand-in only declares the events.

Namespace Mindjet.MindManager.Interop

    Public Class MapPart

        Public Event IsMapPartTopic(pTopic As Topic, ByRef pIsMapPartTopic As Boolean, ByRef pName As String, ByRef pUndoCaption As String)
        Public Event Refresh(pTopic As Topic, isNewTopic As Boolean, ByRef pSuccess As Boolean)

        Friend Sub New()
        End Sub

    End Class

End Namespace
