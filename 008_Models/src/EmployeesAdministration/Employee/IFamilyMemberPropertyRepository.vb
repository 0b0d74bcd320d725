' Declares add, delete and change marking for family member properties, ClearChanges and
' SaveChanges. Properties are loaded for a concrete List of family member ids.
Imports Models.Repositories
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employee
Public Interface IFamilyMemberPropertyRepository
    Sub Add(ByVal familyMemberProperty As FamilyMemberProperty)

    Sub Delete(ByVal familyMemberProperty As FamilyMemberProperty)
    Sub MarkAsChanged(ByVal familyMemberProperty As FamilyMemberProperty)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetAllFamilyMembersProperties(ByVal familyMemberUIDs As List(Of Guid)) As IEnumerable(Of FamilyMemberProperty)
End Interface
End Namespace
