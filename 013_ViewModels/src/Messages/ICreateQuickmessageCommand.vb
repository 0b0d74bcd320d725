' Declares one sub keyed by the receiver's employment Guid, returning no result.
Namespace Messages
Public Interface ICreateQuickmessageCommand

    Sub CreateQuickmessage(ByVal receiverEmploymentUID As Guid)

End Interface
End Namespace
