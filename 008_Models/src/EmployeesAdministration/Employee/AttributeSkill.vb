' Plain data holder for an attribute or skill given to an employee within one employment, with a
' value, validity and reminder dates, and rating, progress, target and points figures.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employee

Public Class AttributeSkill
	Property EmployeeAttributeSkillUID As Guid
	Property EmployeeUID As Guid
	Property EmploymentUID As Guid
	''' <summary>
	''' Key of the company-level definition; the CompanyAttributeSkill properties below hold its
	''' name, group, category, color, type, value type and icon as separate values, and nothing here
	''' keeps them in step with it.
	''' </summary>
	Property CompanyAttributeSkillUID As Guid
	Property CompanyAttributeSkillName As String
	Property CompanyAttributeSkillGroupUID As Guid
	Property CompanyAttributeSkillGroup As String
	Property CompanyAttributeSkillCategoryUID As Guid
	Property CompanyAttributeSkillCategory As String
	Property CompanyAttributeSkillColor As Integer
	Property CompanyAttributeSkillType As PropertyTyp
	Property CompanyAttributeSkillValueType As PropertyWertTyp
	Property CompanyAttributeSkillIcon As Byte()
	Property Value As String
	Property Remark As String
	Property ValidFrom As Date?
	Property ValidUntil As Date?
	Property RemindingOn As Date?
	Property Storno As Boolean
	Property KnowHow As String
	Property Rating As Integer
	Property RatingText As String
	Property Progress As Integer
	Property Target As Integer
	Property Points As Integer
End Class

End Namespace
