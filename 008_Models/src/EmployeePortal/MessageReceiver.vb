' Links one message to a single receiver, either an employment or a user. Both are nullable,
' together with the sender, answer and done flag.
Namespace EmployeePortal
Public Class MessageReceiver
    Property ReceiverUID As Guid
    Property MessageUID As Guid
    Property ReceiverEmploymentUID As Nullable(Of Guid)
    Property ReceiverUserUID As Nullable(Of Guid)
    Property SenderEmploymentUID As Nullable(Of Guid)

    Property Answer As String
    Property IsDone As Boolean
End Class
End Namespace
