' Holds one employee's integer degree-of-disability value, a required start date and an
' ExhibitoryAdministration text.
Namespace EmployeesAdministration.Employee

Public Class DegreeOfDisability
	Public Property DegreeOfDisabilityUID As Guid
	Public Property EmployeeUID As Guid
	Public Property ValidFrom As Date
	Public Property Value As Integer
	Public Property ExhibitoryAdministration As String
End Class

End Namespace
