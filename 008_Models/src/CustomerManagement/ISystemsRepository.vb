Imports System.Linq.Expressions

Namespace CustomerManagement

''' <summary>
''' Systems hang off customers, so the list getter takes customer ids. Unlike most other system
''' repositories there is no DeleteRange.
''' </summary>
Public Interface ISystemsRepository

    Sub Add(ByVal system As CustomerSystem)

    Sub Delete(ByVal system As CustomerSystem)

    Sub MarkAsChanged(ByVal system As CustomerSystem)

    Sub ClearChanges()

    Sub SaveChanges()

    ''' <summary>
    ''' Gets a system.
    ''' </summary>
    ''' <param name="id">The system's unique identifier.</param>
    ''' <returns>Returns the found system.</returns>
    Function GetSystem(ByVal id As Guid) As CustomerSystem

    ''' <summary>
    ''' Gets all systems for customers.
    ''' </summary>
    ''' <param name="customerIds">The customer's unique identifiers.</param>
    ''' <returns>Returns the found systems.</returns>
    Function GetCustomerSystems(ByVal customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerSystem)

End Interface
End Namespace
