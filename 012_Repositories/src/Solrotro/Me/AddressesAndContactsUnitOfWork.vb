' Bundles the employee, employee address and employee contact repositories behind one interface
' for editing a person's addresses and contacts. The constructor builds each repository once from
' the same context factory. The three read-only properties hand out those same instances for the
' object's lifetime, so callers reach every repository through this object rather than creating
' their own.
Imports Lorvator.DataModels.HumanResources
Imports Models.Administration.Employment
Imports Models.EmployeesAdministration.Employee

Namespace Solrotro.Me

    Public Class AddressesAndContactsUnitOfWork
        Implements IAddressesAndContactsUnitOfWork

        Private _contextFactory As Func(Of Entities)
        Private _editEmployee As EmployeeRepository
        Private _editEmployeeAddresses As EmployeeAddressRepository
        Private _editEmployeeContacts As EmployeeContactRepository

        Public Sub New(contextFactory As Func(Of Entities))
            ' A missing factory fails here at construction rather than later, when a repository
            ' first tries to open a context.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
            _editEmployee = New EmployeeRepository(contextFactory)
            _editEmployeeAddresses = New EmployeeAddressRepository(contextFactory)
            _editEmployeeContacts = New EmployeeContactRepository(contextFactory)

        End Sub

        Public ReadOnly Property EditEmployee As IEmployeeRepository Implements IAddressesAndContactsUnitOfWork.EditEmployee
            Get
                Return _editEmployee
            End Get
        End Property
        Public ReadOnly Property EditEmployeeAddresses As IAddressRepository Implements IAddressesAndContactsUnitOfWork.EditEmployeeAddresses
            Get
                Return _editEmployeeAddresses
            End Get
        End Property
        Public ReadOnly Property EditEmployeeContacts As IContactRepository Implements IAddressesAndContactsUnitOfWork.EditEmployeeContacts
            Get
                Return _editEmployeeContacts
            End Get
        End Property

    End Class

End Namespace
