' Exposes the hashed-password command; the document commands factory returns the same type.
Namespace Common.Commands
    Public Interface IGetNewHashedPasswordCommandComponent

        Function GetGetNewHashedPasswordCommand() As IGetNewHashedPasswordCommand

    End Interface
End Namespace
