' Shows what is linked to the contact with the given id.
Namespace CustomerManagement.Commands
    Public Interface IShowContactLinksCommand

        Sub ShowContactLinks(contactId As Guid)

    End Interface
End Namespace
