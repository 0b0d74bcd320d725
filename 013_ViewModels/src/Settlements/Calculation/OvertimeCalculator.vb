' Computes an overtime amount for one employment. It adds the hours of each selected worktime (net
' of break when the model asks for that) to the hours of every absence, then subtracts a
' comparison value and, optionally, the included overtime. Zero-valued worktime and absence
' results are returned alongside the total.
Imports Models.Settlements

Namespace Settlements.Calculation
Friend Class OvertimeCalculator
	Inherits EntityCalculator

	Public Function Calculate(employment As Employment, assignment As ModelAssignment) As (value As Decimal, worktimes As IList(Of WorktimeResult), absences As IList(Of AbsenceResult))
		Dim resultDouble As Double
		Dim worktimes As New List(Of WorktimeResult)
		Dim absences As List(Of AbsenceResult)
		' Only worktimes in state Ausgewählt count. Each counted time still gets a WorktimeResult
		' with zero value and zero factored value, so the result lists which times fed the total.
		For Each time In employment.Worktimes

			If time.State <> HumanResourcesEnums.ZeitenStatusEinsatz.Ausgewählt Then
				Continue For
			End If
			resultDouble += If(assignment.Model.ReduceByBreaktime, time.WorkedHours - time.Break, time.WorkedHours)
			worktimes.Add(New WorktimeResult(time, 0, 0))
		Next
		absences = New List(Of AbsenceResult)
		' Absences are added with no state check, so every absence on the employment counts.
		For Each absence In employment.Absences

			resultDouble += absence.Hours
			absences.Add(New AbsenceResult(absence, assignment.Model, 0))

		Next
		' Clamped at zero, so undertime never turns into a negative result. Example: 170 worked
		' plus 8 absence hours is 178; 178 minus 160 monthly hours gives 18; with 10 included
		' overtime the result is 8.
		resultDouble = Math.Max(resultDouble - GetComparisonValue(employment, assignment.Model), 0)
		If assignment.Model.ReduceByIncludedOvertime Then
			resultDouble = Math.Max(resultDouble - employment.IncludedOvertime, 0)
		End If
		Return (CDec(resultDouble), worktimes, absences)
	End Function

	Private Shared Function GetComparisonValue(employment As Employment, model As SettlementModel) As Double
		Dim comparisonValue As HumanResourcesEnums.MehrarbeitsVergleiche = model.OvertimeComparison
		' Only the Monatsstunden comparison subtracts anything; every other setting returns 0, so
		' all counted hours become overtime.
		If comparisonValue = HumanResourcesEnums.MehrarbeitsVergleiche.Monatsstunden Then
			Return employment.MonthlyHours
		End If
		Return 0
	End Function

End Class
End Namespace
