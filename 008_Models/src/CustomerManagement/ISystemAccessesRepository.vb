Imports System.Linq.Expressions

Namespace CustomerManagement

''' <summary>
''' Same change-tracking shape as the other system repositories: changes registered here are written
''' by SaveChanges and dropped by ClearChanges.
''' </summary>
Public Interface ISystemAccessesRepository

    Sub Add(ByVal access As SystemAccess)

    Sub Delete(ByVal access As SystemAccess)

    ''' <summary>
    ''' Bulk counterpart of Delete.
    ''' </summary>
    Sub DeleteRange(ByVal accesses As IEnumerable(Of SystemAccess))

    Sub MarkAsChanged(ByVal access As SystemAccess)

    Sub ClearChanges()

    Sub SaveChanges()

    ''' <summary>
    ''' Gets a system access.
    ''' </summary>
    ''' <param name="id">The access's unique identifier.</param>
    ''' <returns>The access with the given identifier. If there is no access for the given id the method returns null.</returns>
    Function GetAccess(ByVal id As Guid) As SystemAccess

    ''' <summary>
    ''' Gets all accesses for systems.
    ''' </summary>
    ''' <param name="systemIds">The system's unique identifiers.</param>
    ''' <returns>Returns the found accesses.</returns>
    Function GetAccesses(ByVal systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SystemAccess)

End Interface
End Namespace
