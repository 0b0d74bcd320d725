' Declares add, delete and change marking for family members, ClearChanges and SaveChanges, and
' listing one employee's family members.
Imports Models.Repositories

Namespace EmployeesAdministration.Employee
Public Interface IFamilyMemberRepository
    Sub Add(ByVal familyMember As FamilyMember)
    Sub Delete(ByVal familyMember As FamilyMember)
    Sub MarkAsChanged(ByVal familyMember As FamilyMember)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployeeFamilyMembers(ByVal employeeUID As Guid) As IEnumerable(Of FamilyMember)
End Interface
End Namespace
