' Read-only access that returns the currently active users.
Namespace Users
Public Interface IListUsersRepository
    Function GetActiveUsers() As IEnumerable(Of ListUser)
End Interface
End Namespace
