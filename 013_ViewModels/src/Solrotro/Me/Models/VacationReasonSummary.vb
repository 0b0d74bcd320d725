' Holds a summary of one absence reason: its display data, how many absences it has and the days
' each absence counts.
Imports HumanResourcesEnums
Namespace Solrotro.Me.Models
Public Class VacationReasonSummary
	Public Property ReasonId As Guid
	Public Property ReasonName As String
	Public Property ReasonShortName As String
	Public Property ReasonColor As Integer
	Public Property ReasonType As FehlgrundTyp
	Public Property ReasonCount As Integer

	Public Property ReasonAbsenceDays As Double


	''' <summary>
	''' Computed on each read: for example, ReasonCount 3 and ReasonAbsenceDays 0.5 give 1.5.
	''' </summary>
	Public ReadOnly Property Value() As Double
		Get
			Return ReasonCount * ReasonAbsenceDays
		End Get
	End Property


	Public Property IsHalfDayAbsence As Boolean

End Class
End Namespace
