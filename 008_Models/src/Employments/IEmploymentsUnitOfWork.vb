' Gathers the repositories used by employment code into one unit of work. Employees, employments,
' role assignments, role privileges and roles are generic repositories. Activities and workplaces
' are read-only generic repositories keyed by Guid. Categories, groups and types come from Common,
' and default role assignments and employment rights come from EmploymentRights. Addresses and
' contacts come from EmployeesAdministration.Employee. ClearChanges and SaveChanges are declared
' on the unit of work.
Imports Models.Repositories
Imports Models.EmployeesAdministration
Imports Models.EmployeesAdministration.Employee
Imports Models.Employments
Imports Models.Assignment
Imports Models.EmploymentRights

Namespace Employments
Public Interface IEmploymentsUnitOfWork

    ReadOnly Property Activities() As IGenericReadOnlyRepository(Of Activity, Guid)
    ReadOnly Property Addresses() As IAddressRepository
    ReadOnly Property Businesses() As IBusinessesRepository
    ReadOnly Property Categories() As Common.ICategoriesRepository
    ReadOnly Property Companies() As ICompaniesRepository
    ReadOnly Property Contacts() As IContactRepository
    ReadOnly Property DefaultRoleAssignments() As IDefaultAssignmentsRepository
    ReadOnly Property Departments() As IDepartmentsRepository
    ReadOnly Property Employees() As IGenericRepository(Of Employee)
    ReadOnly Property EmploymentGroups() As IEmploymentGroupsRepository
    ReadOnly Property Employments() As IGenericRepository(Of Employment)
    ReadOnly Property EmploymentRights() As IEmploymentRightsRepository
    ReadOnly Property Groups() As Common.IGroupsRepository
    ReadOnly Property RoleAssignments() As IGenericRepository(Of EmployeeRoleAssignment)
    ReadOnly Property RolePrivileges() As IGenericRepository(Of EmployeeRolePrivilege)
    ReadOnly Property Roles() As IGenericRepository(Of EmployeeRole)
    ReadOnly Property Types() As Common.ITypesRepository
    ReadOnly Property Workplaces() As IGenericReadOnlyRepository(Of Workplace, Guid)

    Sub ClearChanges()
    Sub SaveChanges()

End Interface
End Namespace
