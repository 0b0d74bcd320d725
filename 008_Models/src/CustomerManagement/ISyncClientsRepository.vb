Imports System.Linq.Expressions

Namespace CustomerManagement
''' <summary>
''' Defines methods to access sync client data.
''' </summary>
Public Interface ISyncClientsRepository

    ''' <summary>
    ''' Add, Delete, DeleteRange and MarkAsChanged register changes. SaveChanges is the member that
    ''' persists them, and ClearChanges drops any that are not yet saved.
    ''' </summary>
    Sub Add(ByVal client As SyncClient)

    Sub Delete(ByVal client As SyncClient)

    ''' <summary>
    ''' Bulk counterpart of Delete for several clients.
    ''' </summary>
    Sub DeleteRange(ByVal clients As IEnumerable(Of SyncClient))

    Sub MarkAsChanged(ByVal client As SyncClient)

    Sub ClearChanges()

    Sub SaveChanges()

    ''' <summary>
    ''' Gets a sync client.
    ''' </summary>
    ''' <param name="id">The sync client's unique identifier.</param>
    ''' <returns>The sync clients with the given identifier. If there is no client for the given id the method returns null.</returns>
    Function GetClient(ByVal id As Guid) As SyncClient

    ''' <summary>
    ''' Gets all clients for systems.
    ''' </summary>
    ''' <param name="systemIds">The system's unique identifiers.</param>
    ''' <returns>Returns the found clients.</returns>
    Function GetClients(ByVal systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SyncClient)

End Interface
End Namespace
