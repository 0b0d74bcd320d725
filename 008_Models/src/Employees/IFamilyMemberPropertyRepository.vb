' Declares add, delete and change marking for family member properties, ClearChanges and
' SaveChanges, and loading properties for a list of family member ids.
Imports System.Linq.Expressions

Namespace Employees
Public Interface IFamilyMemberPropertyRepository

    Sub Add(ByVal familyMemberProperty As FamilyMemberProperty)

    Sub Delete(ByVal familyMemberProperty As FamilyMemberProperty)

    Sub MarkAsChanged(ByVal familyMemberProperty As FamilyMemberProperty)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetAllFamilyMembersProperties(ByVal familyMemberUIDs As List(Of Guid)) As IEnumerable(Of FamilyMemberProperty)
End Interface
End Namespace
