' Produces a new hashed password as a string and takes no input.
Namespace Common.Commands
    Public Interface IGetNewHashedPasswordCommand

        Function GetNewPassword() As String

    End Interface
End Namespace
