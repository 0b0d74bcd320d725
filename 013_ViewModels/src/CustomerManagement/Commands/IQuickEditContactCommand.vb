' Creates a contact from CreateContactPresets or edits one by id; each path reports a Boolean
' outcome.
Imports Models.CustomerManagement

Namespace CustomerManagement.Commands
    Public Interface IQuickEditContactCommand

        Function CreateContact(presets As CreateContactPresets) As Boolean

        Function EditContact(id As Guid) As Boolean

    End Interface
End Namespace
