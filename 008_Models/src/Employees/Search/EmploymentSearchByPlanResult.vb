Namespace Employees.Search
	Public Class EmploymentSearchByPlanResult

		Public Property EmploymentId As Guid

		Public Property EmploymentName As String
		Public Property EmploymentShortName As String
		Public Property EmploymentColor As Integer
		Public Property EmploymentImage As Byte()

		Public Property DefaultBusinessId As Guid
		Public Property DefaultDepartmentId As Guid
		'Ist der Einsatz im Hauptbetrieb diese Person


		Public Property PlanInfo As PlanInfo

		''' <summary>
		''' False when PlanInfo is Nothing. Only the business is compared, not DefaultDepartmentId,
		''' so a plan in another department of the same business still counts as the default
		''' business.
		''' </summary>
		Public ReadOnly Property IsDefaultBusiness As Boolean
			Get
				If (PlanInfo Is Nothing) Then
					Return False
				End If
				Return PlanInfo.BusinessId = DefaultBusinessId
			End Get
		End Property
		''' <summary>
		''' Maximal arbeitbare Stunden Woche
		''' </summary>
		Public Property MaxWeekHours As Double
		''' <summary>
		''' Geleistete Stunden Woche
		''' </summary>
		Public Property WorkedWeekHours As Double


		''' <summary>
		''' Maximal arbeitbare Stunden Monat
		''' </summary>
		Public Property MaxMonthHours As Double
		''' <summary>
		''' Geleistete Stunden Monat
		''' </summary>
		Public Property WorkedMonthHours As Double

		''' <summary>
		''' Suchtagsdaten in Angelehnheit an PlanInfo Tag
		''' </summary>
		Public ReadOnly Property SearchDayInfo As EmploymentWeekDayInformation
			Get
				' The lookup key is the weekday of PlanInfo.Day. The result is Nothing when there
				' is no PlanInfo or no entry for that weekday.
				If PlanInfo Is Nothing OrElse Not WeekDayInfos.ContainsKey(PlanInfo.Day.DayOfWeek) Then Return Nothing
				Return WeekDayInfos(PlanInfo.Day.DayOfWeek)
			End Get
		End Property

		''' <summary>
		''' Starts as an empty dictionary, so SearchDayInfo can call ContainsKey without a null
		''' check. It holds at most one entry per weekday.
		''' </summary>
		Public Property WeekDayInfos As New Dictionary(Of DayOfWeek, EmploymentWeekDayInformation)

	End Class
End Namespace
