' Holds a short titled text message for an employment, with optional creator employment or user
' identifiers.
Namespace Messages
    Public Class QuickMessage
        Public Property MessageId As Guid
        Public Property CreatorEmploymentId As Guid?
        Public Property CreatorUserId As Guid?
        Public Property EmploymentId As Guid
        Public Property Text As String
        Public Property Title As String
    End Class
End Namespace
