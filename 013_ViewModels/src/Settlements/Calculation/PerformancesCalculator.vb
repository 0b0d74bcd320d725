' Settles the performances recorded on worktimes against a performance-based model. Each selected
' worktime inside the assignment's time span contributes its performances. Each performance is
' rounded with its own factor, filtered by the model's performance types and threshold, and
' converted by value type. GetResult then prices it, and surcharge group rules may shrink it or
' drop it. Under Höchstbetrag, pricing also removes entries from ModelResults already in
' groupResults, so earlier models' results change as a side effect and the order in which models
' are calculated matters.
Imports Models.Settlements

Namespace Settlements.Calculation
Friend Class PerformancesCalculator
	Inherits EntityCalculator

	Public Function Calculate(employment As Employment, assignment As ModelAssignment, group As SurchargeGroup, groupResults As List(Of ModelResult)) As (value As Decimal, performances As IList(Of PerformanceResult))
		Dim sumValue As Decimal
		Dim performances = New List(Of PerformanceResult)()
		Dim model = assignment.Model
		GetFactor(employment, model)
		For Each time In employment.Worktimes

			' Worktimes without performances are skipped before the span check, and so are
			' worktimes whose start and end fall outside the assignment.
			If time.State <> HumanResourcesEnums.ZeitenStatusEinsatz.Ausgewählt OrElse time.Performances.Count = 0 OrElse Not assignment.IsTimeSpanInModel(time.WorkStart, time.WorkEnd) Then
				Continue For
			End If
			For Each performance In time.Performances


				' Rounds half away from zero, so 2.345 becomes 2.35. The threshold check below
				' sees this rounded value, not the raw one.
				Dim value = CDec(Math.Round(performance.Value * performance.Factor, 2, MidpointRounding.AwayFromZero))
				If model.PerformanceTypes.Contains(performance.TypeId) AndAlso model.IsValueInThreshold(value) Then
					value = GetValue(model, value)
					' Nothing means a surcharge group rule left nothing to pay, so the performance
					' is neither summed nor listed.
					Dim r = GetResult(model, performance, employment, group, groupResults, value)
					If r Is Nothing Then
						Continue For
					End If
					' The sum adds the unfactored Value of each result; factored amounts stay on
					' the individual results.
					sumValue += r.Value
					performances.Add(r)
				End If
			Next

		Next
		Return (sumValue, performances)
	End Function

	Private Shared Function GetValue(model As SettlementModel, perfValue As Decimal) As Decimal
		Select Case model.ValueType
			' Häufigkeit counts occurrences, so each qualifying performance is worth 1 whatever
			' its amount. Every other value type keeps the rounded amount.
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Häufigkeit
				perfValue = 1
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Spesen
				perfValue = perfValue
		End Select
		Return perfValue
	End Function

	Private Shared Function GetResult(model As SettlementModel, performance As WorktimePerformance, employment As Employment, group As SurchargeGroup, groupResults As List(Of ModelResult), value As Decimal) As PerformanceResult

		' With no group, single selection (Einzeln) or no earlier group results, the performance
		' is paid in full. The factored value here uses Math.Round's default midpoint handling (to
		' even), unlike the away-from-zero rounding applied earlier.
		If group Is Nothing OrElse group.Selection = HumanResourcesEnums.ZuschlagsgruppenAuswahl.Einzeln OrElse groupResults.Count = 0 Then
			Return New PerformanceResult(performance, value, Math.Round(value * GetFactor(employment, model), 2))

		End If
		Select Case group.Selection
			Case HumanResourcesEnums.ZuschlagsgruppenAuswahl.Differenzbetrachtung
				Return HandleDifference(model, performance, employment, group, groupResults, value)
			Case HumanResourcesEnums.ZuschlagsgruppenAuswahl.Höchstbetrag
				Return HandleHighestValue(model, performance, employment, group, groupResults, value)
			' Any selection other than the three handled here stops the calculation with an
			' exception.
			Case Else
				Throw New Exception($"Could not handle operation {group.Selection} for performance based models.")
		End Select


	End Function

	Private Shared Function HandleHighestValue(model As SettlementModel, performance As WorktimePerformance, employment As Employment, group As SurchargeGroup, groupResults As List(Of ModelResult), value As Decimal) As PerformanceResult
		' Find a result with a higher value than the current performance value and remove
		' the lowest found
		Dim results = GetResultsForTimeId(groupResults, performance.TimeId)
		' While fewer results use this time than the group's usable model count, the performance is
		' paid directly; otherwise a lower entry has to be replaced.
		If (results.Count = 0) OrElse (results.Count < group.UsableModels) Then
			Return New PerformanceResult(performance, value, Math.Round(value * GetFactor(employment, model), 2))
		Else
			' The loop keeps the lowest factored entry strictly below this value, despite the
			' maxValue name. Each later candidate must undercut the current one, so worktime and
			' performance entries of all matching results compete together.
			Dim initiallyFactoredValue = Math.Round(value * GetFactor(employment, model), 2)
			Dim maxValue = initiallyFactoredValue
			Dim maxResult As ModelResult = Nothing
			Dim maxWorktimeResult As WorktimeResult = Nothing
			Dim maxPerformanceResult As PerformanceResult = Nothing
			For Each groupResult In results
				Dim worktimeResult = groupResult.GetWorktimeResult(performance.TimeId)
				If worktimeResult IsNot Nothing AndAlso worktimeResult.FactoredValue < maxValue Then
					maxValue = worktimeResult.FactoredValue
					maxResult = groupResult
					maxWorktimeResult = worktimeResult
					maxPerformanceResult = Nothing
				End If
				Dim maxPerfResult = groupResult.GetPerformanceResult(performance.Id)
				If maxPerfResult IsNot Nothing AndAlso maxPerfResult.FactoredValue < maxValue Then
					maxValue = maxPerfResult.FactoredValue
					maxResult = groupResult
					maxWorktimeResult = Nothing
					maxPerformanceResult = maxPerfResult
				End If

			Next
			' We found a result where we can remove the value
			If maxPerformanceResult IsNot Nothing Then
				maxResult.UsedPerformances.Remove(maxPerformanceResult)
				maxResult.Value -= maxPerformanceResult.Value
				maxResult.FactoredValue = CDec(Math.Round(maxResult.Value * maxResult.Factor, 2))
				Return New PerformanceResult(performance, value, initiallyFactoredValue)
			ElseIf maxWorktimeResult IsNot Nothing Then
				maxResult.UsedWorktimes.Remove(maxWorktimeResult)
				maxResult.Value -= maxWorktimeResult.Value
				maxResult.FactoredValue = CDec(Math.Round(maxResult.Value * maxResult.Factor, 2))
				Return New PerformanceResult(performance, value, initiallyFactoredValue)
			Else
				Return Nothing
			End If

		End If
	End Function

	''' <summary>
	''' Keeps the group results that already used the given time, preserving their order. The
	''' capacity is sized to the whole input so no reallocation happens.
	''' </summary>
	Private Shared Function GetResultsForTimeId(groupedResults As List(Of ModelResult), timeId As Guid) As List(Of ModelResult)
		Dim modelResults As List(Of ModelResult) = New List(Of ModelResult)(groupedResults.Count)
		For Each modelResult In groupedResults
			If modelResult.HasUsedTimeId(timeId) Then
				modelResults.Add(modelResult)
			End If
		Next
		Return modelResults
	End Function

	''' <summary>
	''' Pays only what exceeds the group's factored amounts. Example: value 8 at factor 1.5 gives
	''' 12.00; with a group sum of 9.00 the difference is 3.00, so value becomes 2.00 and the
	''' factored value 3.00.
	''' </summary>
	Private Shared Function HandleDifference(model As SettlementModel, performance As WorktimePerformance, employment As Employment, group As SurchargeGroup, groupResults As List(Of ModelResult), value As Decimal) As PerformanceResult
		' The sum covers worktime entries on this performance's time and performance entries with
		' this performance's id. A value of zero means no group result has paid for it yet.
		Dim sumValue = GetGroupTimeValuesSum(groupResults, performance.Id, performance.TimeId)
		Dim factor = GetFactor(employment, model)
		Dim factoredValue = Math.Round(value * factor, 2)

		If sumValue = 0 Then
			Return New PerformanceResult(performance, value, factoredValue)
		End If

		Dim diffValue = factoredValue - sumValue
		If diffValue > 0 Then
			' The unfactored value is recovered from the difference. A zero factor yields 0
			' instead of dividing by zero.
			value = If(factor = 0, 0, Math.Round(diffValue / factor, 2))
			Return New PerformanceResult(performance, value, diffValue)
		Else
			' When the group has already paid as much or more, nothing is added.
			Return Nothing
		End If
	End Function

	Private Shared Function GetGroupTimeValuesSum(groupResults As List(Of ModelResult), performanceId As Guid, timeId As Guid) As Decimal
		Dim sumValue As Decimal
		For Each groupResult In groupResults
			' Walks to the end of the longer of the two lists, and each index is checked against
			' each list's own count. Worktime entries are matched by time id, performance entries
			' by performance id.
			For index = 0 To Math.Max(groupResult.UsedWorktimes.Count - 1, groupResult.UsedPerformances.Count - 1)
				If index < groupResult.UsedWorktimes.Count AndAlso groupResult.UsedWorktimes(index).TimeId = timeId Then
					sumValue += groupResult.UsedWorktimes(index).FactoredValue
				End If
				If index < groupResult.UsedPerformances.Count AndAlso groupResult.UsedPerformances(index).PerformanceId = performanceId Then
					sumValue += groupResult.UsedPerformances(index).FactoredValue
				End If
			Next
		Next
		Return sumValue
	End Function

End Class
End Namespace
