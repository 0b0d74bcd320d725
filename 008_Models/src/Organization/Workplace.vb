' Plain data record for a workplace, linked to a business and department, with a display color and
' sort position.
Namespace Organization
	Public Class Workplace
		Public Property BusinessUID As Guid
		Public Property Color As Integer
		Public Property DepartmentUID As Guid
		Public Property Name As String
		Public Property ShortName As String
		Public Property SortId As Integer
		Public Property WorkplaceUID As Guid
	End Class
End Namespace
