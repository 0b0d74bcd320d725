' Plain data holder for a company-level attribute or skill definition, holding its type, scope,
' naming, category and group, sort order, color, icon bytes and owning company and department,
' with no behavior of its own.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Company

Public Class AttributeSkill
	Property AttributeSkillUID As Guid
	Property Type As PropertyTyp
	Property Scope As PropertyScope
	Property Name As String
	Property ShortName As String
	Property CategoryUID As Guid
	Property Category As String
	Property GroupUID As Guid
	Property Group As String
	Property SortId As Integer
	Property Color As Integer
	Property Icon As Byte()
	Property Remark As String
	Property CompanyUID As Guid
	Property CompanyName As String
	Property CompanyShortName As String
	Property DepartmentUID As Guid
	Property DepartmentName As String
	Property DepartmentShortName As String
	Property Active As Boolean
	Property ValueType As PropertyWertTyp
	Property Storno As Boolean
	''' <summary>
	''' Unlike the other Guid properties, this one is nullable, so an unset reference can be told
	''' apart from a set one.
	''' </summary>
	Property SpeechUID As Guid?
	Property Speech As String
End Class

End Namespace
