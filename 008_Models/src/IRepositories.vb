' Declares root-level repositories for companies, working shift models, person properties and
' company-level attribute skills, default shift models, employee groups, sort groups and cost
' centers. Each interface has Add, Delete and MarkAsChanged taking its item, ClearChanges and
' SaveChanges taking nothing, and one or two readers. None inherits IRepository(Of TItem), though
' the member sets match.
Imports Models.Company

Public Interface ICompanyRepository
    Sub Add(ByVal company As Company.Company)
    Sub Delete(ByVal company As Company.Company)
    Sub MarkAsChanged(ByVal company As Company.Company)
    Sub ClearChanges()
    Sub SaveChanges()
    Function GetCompany(ByVal companyUID As Guid) As Company.Company
    ''' <summary>
    ''' Takes no filter and returns a concrete List, whereas most collection readers in this file
    ''' return IEnumerable.
    ''' </summary>
    Function GetCompanies() As List(Of Company.Company)
End Interface


Public Interface IWorkingShiftModelRepository
    Sub Add(ByVal workingShiftModel As EmployeesAdministration.Employment.WorkingShiftModel)
    Sub Delete(ByVal workingShiftModel As EmployeesAdministration.Employment.WorkingShiftModel)
    Sub MarkAsChanged(ByVal workingShiftModel As EmployeesAdministration.Employment.WorkingShiftModel)
    Sub ClearChanges()
    Sub SaveChanges()
    ''' <summary>
    ''' Models are fetched either singly by their own id or as a List for one employment id.
    ''' </summary>
    Function GetWorkingShiftModel(ByVal workingShiftModelUID As Guid) As EmployeesAdministration.Employment.WorkingShiftModel
    Function GetEmploymentWorkingShiftModels(ByVal employmentUID As Guid) As List(Of EmployeesAdministration.Employment.WorkingShiftModel)
End Interface

Public Interface IPersonPropertyRepository
    ''' <summary>
    ''' PersonProperty comes from the Employees namespace, while the item types of the interfaces
    ''' below come from EmployeesAdministration.Company.
    ''' </summary>
    Sub Add(ByVal personProperty As Employees.PersonProperty)
    Sub Delete(ByVal personProperty As Employees.PersonProperty)
    Sub MarkAsChanged(ByVal personProperty As Employees.PersonProperty)
    Sub ClearChanges()
    Sub SaveChanges()
    Function GetPersonProperties() As IEnumerable(Of Employees.PersonProperty)
End Interface

Public Interface ICompanyAttributeSkillRepository
    Sub Add(ByVal attributeSkill As EmployeesAdministration.Company.AttributeSkill)
    Sub Delete(ByVal attributeSkill As EmployeesAdministration.Company.AttributeSkill)
    Sub MarkAsChanged(ByVal attributeSkill As EmployeesAdministration.Company.AttributeSkill)
    Sub ClearChanges()
    Sub SaveChanges()
    ''' <summary>
    ''' The only reader here that takes id lists: it needs both company and department ids, typed as
    ''' List(Of Guid) rather than IEnumerable.
    ''' </summary>
    Function GetAttributesSkills(companyUIDs As List(Of Guid), ByVal departmentUIDs As List(Of Guid)) As IEnumerable(Of EmployeesAdministration.Company.AttributeSkill)
End Interface

Public Interface ICompanyDefaultWorkingShiftModelRepository
    Sub Add(ByVal defaultWorkingShiftModel As EmployeesAdministration.Company.DefaultWorkingShiftModel)
    Sub Delete(ByVal defaultWorkingShiftModel As EmployeesAdministration.Company.DefaultWorkingShiftModel)
    Sub MarkAsChanged(ByVal defaultWorkingShiftModel As EmployeesAdministration.Company.DefaultWorkingShiftModel)
    Sub ClearChanges()
    Sub SaveChanges()
    ''' <summary>
    ''' Like the group, sort-group and cost-center readers below, this takes no arguments.
    ''' </summary>
    Function GetDefaultWorkingShiftModels() As IEnumerable(Of EmployeesAdministration.Company.DefaultWorkingShiftModel)
End Interface

Public Interface ICompanyEmployeeGroupRepository
    Sub Add(ByVal employeeGroup As EmployeesAdministration.Company.EmployeeGroup)
    Sub Delete(ByVal employeeGroup As EmployeesAdministration.Company.EmployeeGroup)
    Sub MarkAsChanged(ByVal employeeGroup As EmployeesAdministration.Company.EmployeeGroup)
    Sub ClearChanges()
    Sub SaveChanges()
    Function GetEmployeeGroups() As IEnumerable(Of EmployeesAdministration.Company.EmployeeGroup)
End Interface

Public Interface ICompanyEmployeeSortGroupRepository
    Sub Add(ByVal employeeSortGroup As EmployeesAdministration.Company.EmployeeSortGroup)
    Sub Delete(ByVal employeeSortGroup As EmployeesAdministration.Company.EmployeeSortGroup)
    Sub MarkAsChanged(ByVal employeeSortGroup As EmployeesAdministration.Company.EmployeeSortGroup)
    Sub ClearChanges()
    Sub SaveChanges()
    Function GetEmployeeSortGroups() As IEnumerable(Of EmployeesAdministration.Company.EmployeeSortGroup)
End Interface

Public Interface ICompanyCostCenterRepository
    Sub Add(ByVal costCenter As EmployeesAdministration.Company.CostCenter)
    Sub Delete(ByVal costCenter As EmployeesAdministration.Company.CostCenter)
    Sub MarkAsChanged(ByVal costCenter As EmployeesAdministration.Company.CostCenter)
    Sub ClearChanges()
    Sub SaveChanges()
    Function GetCostCenters() As IEnumerable(Of EmployeesAdministration.Company.CostCenter)
End Interface
