' Edits a foreign member by id, or adds a new one and returns it.
Imports Models.Events

Namespace EventManagement
    Public Interface IEditForeignMemberCommand

        Sub EditForeignMember(id As Guid)

        Function AddForeignMember() As ForeignMember

    End Interface
End Namespace
