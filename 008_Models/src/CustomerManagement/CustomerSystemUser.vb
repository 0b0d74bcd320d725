' Plain data holder for a user account tied to a system by SystemUID, with role flags, credentials
' and a note; no logic.
Namespace CustomerManagement
    Public Class CustomerSystemUser

#Region "Properties"

        Public Property UserUID As Guid
        Public Property SystemUID As Guid
        Public Property IsAutologonUser As Boolean
        Public Property IsAdmin As Boolean
        Public Property IsProgramUser As Boolean
        Public Property Note As String
        Public Property Password As String
        Public Property Username As String

#End Region

    End Class
End Namespace
