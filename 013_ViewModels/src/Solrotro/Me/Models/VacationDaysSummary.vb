' Holds a day total for one absence reason, along with the reason's identity, title, short name
' and color.
Namespace Solrotro.Me.Models
Public Class VacationDaysSummary

	''' <summary>
	''' The numbers are set explicitly, and None = -1 stands for no reason type.
	''' </summary>
	Public Enum ReasonType
		None = -1
		Vacation = 0
		Diseased = 1
		Miscellaneous = 2
		FurtherEducation = 3
		HolidayCompensation = 4
		School = 5
	End Enum
	Public Property ReasonId As Guid
	Public Property Type As ReasonType
	Public Property Titel As String
	Public Property Shortname As String
	Public Property Color As Integer
	Public Property Value As Double


End Class
End Namespace
