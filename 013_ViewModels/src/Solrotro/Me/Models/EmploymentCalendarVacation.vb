' Holds one absence period of an employment for a calendar view. It carries its date range, its
' reason's display data and type, and the absences it groups.
Imports HumanResourcesEnums
Imports System.Collections.Generic
Imports Models.Employees
Imports System

Namespace Solrotro.Me.Models
	Public Class EmploymentCalendarVacation
		Public Property AbsenceGroupId As Guid
		Public Property EmploymentId As Guid
		Public Property EmploymentName As String

		Public Property From As Date
		Public Property Until As Date
		Public Property ReasonUID As Guid
		Public Property ReasonColor As Integer
		Public Property ReasonShortname As String
		Public Property ReasonName As String
		Public Property ReasonType As FehlgrundTyp

		Public Property Absences As IEnumerable(Of Absence)


	End Class
End Namespace
