' Links a customer to one action, keeping the action's name and day beside its ActionUID, plus a
' free note.
Namespace CustomerManagement

    Public Class CustomerParticipation

        Public Property ParticipationUID As Guid
        Public Property CustomerUID As Guid
        Public Property ActionUID As Guid
        Public Property ActionName As String
        Public Property ActionDay As DateTime
        Public Property Note As String

    End Class

End Namespace
