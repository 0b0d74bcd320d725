' Declares adding messages, ClearChanges and SaveChanges, and fetching messages filtered by an
' IQuery.
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace EmployeePortal

Public Interface IMessagesRepository

    Sub Add(ByVal message As Message)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetMessages(ByVal query As IQuery(Of Message)) As IEnumerable(Of Message)
End Interface
End Namespace
