Imports System.Linq.Expressions

Namespace CustomerManagement
''' <summary>
''' Defines methods to access system user data.
''' </summary>
Public Interface ISystemUsersRepository

    ''' <summary>
    ''' Add, Delete, DeleteRange and MarkAsChanged register changes. SaveChanges is the member that
    ''' persists them, and ClearChanges drops unsaved ones.
    ''' </summary>
    Sub Add(ByVal user As CustomerSystemUser)

    Sub Delete(ByVal user As CustomerSystemUser)

    ''' <summary>
    ''' Bulk counterpart of Delete for several users.
    ''' </summary>
    Sub DeleteRange(ByVal users As IEnumerable(Of CustomerSystemUser))

    Sub MarkAsChanged(ByVal user As CustomerSystemUser)

    Sub ClearChanges()

    Sub SaveChanges()

    ''' <summary>
    ''' Gets a system user.
    ''' </summary>
    ''' <param name="id">The user's unique identifier.</param>
    ''' <returns>The user with the given identifier. If there is no user for the given id the method returns null.</returns>
    Function GetUser(ByVal id As Guid) As CustomerSystemUser

    ''' <summary>
    ''' Gets all users for systems.
    ''' </summary>
    ''' <param name="systemIds">The system's unique identifiers.</param>
    ''' <returns>Returns the found users.</returns>
    Function GetUsers(ByVal systemIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerSystemUser)

End Interface
End Namespace
