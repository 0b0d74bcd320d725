' Holds one repeat rule and chooses the date calculator for it. GetRepeatCalculator turns the
' stored integer IntervalTyp into the enum and hands this instance to the matching calculator,
' which then reads the rule's own fields.
Imports Lorvator.DataModels.HumanResources.Repeatings
Imports HumanResourcesEnums

Public Class Repeats

	Public Sub New()
		Me.Tasks = New HashSet(Of Tasks)()
	End Sub

	Public Function GetRepeatCalculator() As IRepeatDateCalculator
		Dim calculator As IRepeatDateCalculator
		Dim IntervalType As RepeatIntervallTypen = CType(IntervalTyp, RepeatIntervallTypen)

		Select Case IntervalType
			Case RepeatIntervallTypen.tglich
				calculator = New DaylyRepeatCalculator(Me)
			Case RepeatIntervallTypen.wchentlich
				calculator = New WeeklyRepeatCalculator(Me)
			Case RepeatIntervallTypen.monatlich
				calculator = New MonthlyRepeatCalculator(Me)
			Case Else
				' Any other IntervalTyp value, including an integer outside the enum, gives
				' Nothing, so callers must check the result before using it.
				calculator = Nothing
		End Select
		Return calculator
	End Function

	Public Property RepeatUID As System.Guid
	Public Property IntervalTyp As Integer
	Public Property Intervall As Integer
	Public Property Mo As Boolean
	Public Property Di As Boolean
	Public Property Mi As Boolean
	Public Property [Do] As Boolean
	Public Property Fr As Boolean
	Public Property Sa As Boolean
	Public Property So As Boolean
	Public Property xterTagDesMonats As Integer
	Public Property Start As Date
	Public Property Ende As Date
	Public Overridable Property Tasks As ICollection(Of Tasks)

End Class
