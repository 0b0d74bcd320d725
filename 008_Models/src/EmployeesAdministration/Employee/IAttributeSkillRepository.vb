' Declares add, delete and change marking for attribute skills, ClearChanges and SaveChanges, and
' listing one employee's skills.
Imports Models.Repositories

Namespace EmployeesAdministration.Employee
Public Interface IAttributeSkillRepository

    Sub Add(ByVal attributeSkill As AttributeSkill)
    Sub Delete(ByVal attributeSkill As AttributeSkill)

    Sub MarkAsChanged(ByVal attributeSkill As AttributeSkill)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetEmployeeAttributesSkills(ByVal employeeUID As Guid) As IEnumerable(Of AttributeSkill)
End Interface
End Namespace
