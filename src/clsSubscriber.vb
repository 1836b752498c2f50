''' <summary>
''' Holds the integer ID of one subscriber, fixed at construction.
''' </summary>
Friend Class clsSubscriber
  Private i__SubscriberID As Integer

  Friend Sub New(i_SubscriberID As Integer)
    i__SubscriberID = i_SubscriberID
  End Sub

  Friend Sub Destroy()
  End Sub

  Friend ReadOnly Property SubscriberID As Integer
    Get
      Return i__SubscriberID
    End Get
  End Property
End Class
