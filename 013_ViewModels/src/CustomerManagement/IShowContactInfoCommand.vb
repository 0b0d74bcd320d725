' Shows information about the contact person with the given id.
Namespace CustomerManagement
    Public Interface IShowContactInfoCommand

        Sub ShowContactPersonInfo(contacPersonId As Guid)

    End Interface
End Namespace
