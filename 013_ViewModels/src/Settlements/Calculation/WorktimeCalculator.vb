' Settles worktimes against a time-based model and groups the results for booking. Each selected
' worktime inside both the assignment span and the model's timespan (checked with two date lists)
' is turned into time ranges. Breaks are cut from those ranges or deducted as a flat amount, and
' the hours are converted into a value by the model's value type. Surcharge group rules may then
' reduce or drop the value and can alter ModelResults already in groupResults. Surviving results
' are accumulated into WorktimeResultSummary buckets keyed by cost unit, cost center and model id.
Imports Models.Settlements

Namespace Settlements.Calculation
''' <summary>
''' One bucket per cost unit, cost center and model combination. Value is the running sum of the
''' unfactored Values in Results.
''' </summary>
Friend Class WorktimeResultSummary
	Public CostcenterId As Int32
	Public CostUnitId As String
	Public ModelId As Guid
	Public Results As IList(Of WorktimeResult)
	Public Value As Decimal
End Class

Friend Class WorktimeCalculator
	Inherits EntityCalculator

	Public Function Calculate(employment As Employment, assignment As ModelAssignment, calculationGroup As IList(Of ModelAssignment), holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date), surchargeGroup As SurchargeGroup, groupResults As List(Of ModelResult)) As List(Of WorktimeResultSummary)
		Dim model = assignment.Model
		Dim worktimes = New List(Of WorktimeResultSummary)
		For Each time In employment.Worktimes

			If Not IsWorktimeConsiderable(assignment, holidays1, holidays2, time) Then
				Continue For
			End If
			Dim result = GetTimeResult(employment, assignment, calculationGroup, holidays1, holidays2, surchargeGroup, groupResults, time)
			' Times that end up worth nothing are skipped before a bucket is looked up, so no
			' empty summary is created for them.
			If result Is Nothing Then
				Continue For
			End If
			Dim summary = GetWorktimeResultSummary(employment, worktimes, model, time)
			summary.Value += result.Value
			summary.Results.Add(result)

		Next
		Return worktimes
	End Function

	Private Shared Function IsWorktimeConsiderable(model As ModelAssignment, holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date), time As Worktime) As Boolean
		'grundsätzlich nur ausgewählt
		Return time.State = HumanResourcesEnums.ZeitenStatusEinsatz.Ausgewählt AndAlso model.IsTimeSpanInModel(time.WorkStart, time.WorkEnd) AndAlso model.Model.IsTimespanInModel(time.WorkStart, time.WorkEnd, holidays1, holidays2)
	End Function

	Private Shared Function GetValue(model As SettlementModel, time As Worktime, ranges As IEnumerable(Of TimeRange), employment As Employment, surchargeGroup As SurchargeGroup, groupResults As List(Of ModelResult), Optional breakDiff As Decimal = 0) As WorktimeResult
		' 20200220 Abzug Pausenmindestzeit - TFS 25586
		' Pausenmindestzeit je Einsatz auf Teilzeiten in Regelarbeitszeiten verrechnen
		Dim value As Decimal = GetValue(model, time, ranges, employment) - breakDiff
		' A value that is zero or negative after the break deduction yields no result at all.
		If value <= 0 Then
			Return Nothing
		End If

		' Paid in full when there is no group, no earlier group result, or single selection
		' (Einzeln).
		If surchargeGroup Is Nothing OrElse groupResults.Count = 0 OrElse surchargeGroup.Selection = HumanResourcesEnums.ZuschlagsgruppenAuswahl.Einzeln Then
			Dim factoredValue = Math.Round(value * GetFactor(employment, model), 2)
			Return New WorktimeResult(time, value, factoredValue)
		End If
		Select Case surchargeGroup.Selection
			Case HumanResourcesEnums.ZuschlagsgruppenAuswahl.Differenzbetrachtung
				Return HandleDifference(model, time, employment, surchargeGroup, groupResults, value)
			Case HumanResourcesEnums.ZuschlagsgruppenAuswahl.Höchstbetrag
				Return HandleHighestValue(model, time, employment, surchargeGroup, groupResults, value)
		End Select
		' An unhandled selection returns Nothing here, so the time is dropped silently where the
		' performance calculator would throw.
		Return Nothing

	End Function

	Private Shared Function HandleHighestValue(model As SettlementModel, time As Worktime, employment As Employment, group As SurchargeGroup, groupResults As List(Of ModelResult), value As Decimal) As WorktimeResult

		Dim results = GetResultsForTimeId(groupResults, time.Id)
		' While fewer group results use this time than the group allows (UsableModels), the time
		' is paid in full without touching other results.
		If (results.Count = 0) OrElse (results.Count < group.UsableModels) Then
			Return New WorktimeResult(time, value, Math.Round(value * GetFactor(employment, model), 2))
		End If
		Dim initiallyFactoredValue As Decimal = Math.Round(value * GetFactor(employment, model), 2)
		Dim maxValue As Decimal = initiallyFactoredValue
		Dim maxResult As ModelResult = Nothing
		Dim maxWorktimeResult As WorktimeResult = Nothing
		Dim maxPerformanceResult As PerformanceResult = Nothing
		' Keeps the lowest factored entry below the new value across worktime results on this time
		' and performance results on this time.
		For index = 0 To results.Count - 1
			Dim groupResult = results(index)
			Dim worktimeResult = groupResult.GetWorktimeResult(time.Id)
			If worktimeResult IsNot Nothing AndAlso worktimeResult.FactoredValue < maxValue Then
				maxValue = worktimeResult.FactoredValue
				maxResult = groupResult
				maxWorktimeResult = worktimeResult
				maxPerformanceResult = Nothing
			End If
			Dim perfValue = groupResult.GetTimePerformanceResult(time.Id)
			If perfValue IsNot Nothing AndAlso perfValue.FactoredValue < maxValue Then
				maxValue = perfValue.FactoredValue
				maxResult = groupResult
				maxWorktimeResult = Nothing
				maxPerformanceResult = perfValue
			End If


		Next
		' The replaced entry leaves its ModelResult. That result's Value is reduced and its
		' FactoredValue recomputed with its own Factor, and the new time is then paid at its full
		' factored value.
		If maxPerformanceResult IsNot Nothing Then
			maxResult.UsedPerformances.Remove(maxPerformanceResult)
			maxResult.Value -= maxPerformanceResult.Value
			maxResult.FactoredValue = CDec(Math.Round(maxResult.Value * maxResult.Factor, 2))
			Return New WorktimeResult(time, value, initiallyFactoredValue)
		ElseIf maxWorktimeResult IsNot Nothing Then
			maxResult.UsedWorktimes.Remove(maxWorktimeResult)
			maxResult.Value -= maxWorktimeResult.Value
			maxResult.FactoredValue = CDec(Math.Round(maxResult.Value * maxResult.Factor, 2))
			Return New WorktimeResult(time, value, initiallyFactoredValue)
		Else
			' No existing entry is cheaper than the new one, so the new time loses and is not
			' paid.
			Return Nothing
		End If
	End Function

	Private Shared Function GetResultsForTimeId(groupedResults As List(Of ModelResult), timeId As Guid) As List(Of ModelResult)
		Dim modelResults = New List(Of ModelResult)(groupedResults.Count)
		For Each modelResult In groupedResults
			If modelResult.HasUsedTimeId(timeId) Then
				modelResults.Add(modelResult)
			End If
		Next
		Return modelResults
	End Function

	Private Shared Function HandleDifference(model As SettlementModel, time As Worktime, employment As Employment, group As SurchargeGroup, groupResults As List(Of ModelResult), value As Decimal) As WorktimeResult
		' Sums factored worktime and performance entries of all group results that refer to this
		' time.
		Dim sumValue = GetGroupTimeValuesSum(groupResults, time.Id)
		Dim factor = GetFactor(employment, model)
		Dim factoredValue = Math.Round(value * factor, 2)
		If sumValue = 0 Then
			Return New WorktimeResult(time, value, factoredValue)
		End If

		Dim diffValue = factoredValue - sumValue
		' Example: value 4 at factor 1.25 gives 5.00; against a group sum of 3.50 the difference
		' is 1.50 and the value becomes 1.20. With a group sum of 5.00 or more, Nothing is
		' returned.
		If value > 0 AndAlso diffValue > 0 Then
			value = If(factor = 0, 0, Math.Round(diffValue / factor, 2))
			Return New WorktimeResult(time, value, diffValue)
		Else
			Return Nothing
		End If
	End Function

	Private Shared Function GetGroupTimeValuesSum(groupResults As List(Of ModelResult), timeId As Guid) As Decimal
		Dim sumValue As Decimal
		For Each groupResult In groupResults
			' Never index out of collection. As the collections may have different sizes of items...
			For index = 0 To Math.Max(groupResult.UsedWorktimes.Count - 1, groupResult.UsedPerformances.Count - 1)
				If index < groupResult.UsedWorktimes.Count AndAlso groupResult.UsedWorktimes(index).TimeId = timeId Then
					sumValue += groupResult.UsedWorktimes(index).FactoredValue
				End If
				If index < groupResult.UsedPerformances.Count AndAlso groupResult.UsedPerformances(index).TimeId = timeId Then
					sumValue += groupResult.UsedPerformances(index).FactoredValue
				End If
			Next
		Next
		Return sumValue
	End Function

	''' <summary>
	''' Finds the bucket for this time's cost unit, cost center and model, and appends a new empty
	''' one to the caller's list when none exists yet. The returned bucket is the shared instance
	''' that Calculate then adds to.
	''' </summary>
	Private Shared Function GetWorktimeResultSummary(employment As Employment, groupedResults As List(Of WorktimeResultSummary), model As SettlementModel, time As Worktime) As WorktimeResultSummary
		Dim costUnitId = GetCostUnitId(employment, time, model.CostUnitSelection)
		Dim costcenterId = GetCostcenterId(employment, time, model.CostcenterSelection)
		Dim result = GetGroupedResult(groupedResults, costUnitId, costcenterId, model.SettlementModelUID)
		If result Is Nothing Then
			result = New WorktimeResultSummary With {.CostcenterId = costcenterId, .CostUnitId = costUnitId, .ModelId = model.SettlementModelUID, .Results = New List(Of WorktimeResult), .Value = 0D}
			groupedResults.Add(result)
		End If
		Return result
	End Function

	Private Shared Function GetGroupedResult(groupedResults As List(Of WorktimeResultSummary), costUnit As String, costcenterId As Int32, modelId As Guid) As WorktimeResultSummary
		For index = 0 To groupedResults.Count - 1
			Dim worktimeResult = groupedResults(index)
			' Cost units match case-insensitively, so "ab1" and "AB1" share a bucket; cost center
			' and model id must match exactly.
			If worktimeResult.CostcenterId = costcenterId AndAlso worktimeResult.ModelId = modelId AndAlso String.Equals(worktimeResult.CostUnitId, costUnit, StringComparison.InvariantCultureIgnoreCase) Then
				Return worktimeResult
			End If
		Next
		Return Nothing
	End Function

	Private Shared Function GetCostUnitId(employment As Employment, worktime As Worktime, selection As HumanResourcesEnums.Kostenträgerquellen) As String
		Select Case selection
			Case HumanResourcesEnums.Kostenträgerquellen.Zeitdatensatz
				Return worktime.BusinessCostUnitId
			Case HumanResourcesEnums.Kostenträgerquellen.ZeitdatensatzGeschäftsfall
				Return worktime.CompanyCostUnitId
			Case HumanResourcesEnums.Kostenträgerquellen.Einsatz
				Return employment.BusinessCostUnitId
			Case HumanResourcesEnums.Kostenträgerquellen.Einsatzgeschäftsfall
				Return employment.CompanyCostUnitId
			' An unknown source gives an empty cost unit, so all such times group together per
			' cost center and model.
			Case Else
				Return String.Empty
		End Select
	End Function

	Private Shared Function GetCostcenterId(employment As Employment, worktime As Worktime, selection As HumanResourcesEnums.Kostenstellenquellen) As Int32
		Select Case selection
			Case HumanResourcesEnums.Kostenstellenquellen.Einsatz
				' A missing cost center number becomes 0, the same as an unselected source.
				Return employment.CostcenterNumber.GetValueOrDefault()
			Case HumanResourcesEnums.Kostenstellenquellen.Zeitdatensatz
				Return worktime.CostcenterNumber.GetValueOrDefault()
			Case Else
				Return 0
		End Select
	End Function

	Private Shared Function GetTimeResult(employment As Employment, model As ModelAssignment, calculationGroup As IList(Of ModelAssignment), holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date), surchargeGroup As SurchargeGroup, groupResults As List(Of ModelResult), time As Worktime) As WorktimeResult
		' 20200220 Abzug Pausenmindestzeit - TFS 25586
		' Pausenmindestzeit je Einsatz auf Teilzeiten in Regelarbeitszeiten verrechnen
		Dim ranges As IEnumerable(Of TimeRange) = GetTimeRanges(time.WorkStart, time.WorkEnd, model.Model, calculationGroup, holidays1, holidays2)
		' Three break strategies. Without break reduction, the full ranges are valued. When the
		' recorded breaks do not cover the break total, the flat Break is subtracted from the
		' converted value. Otherwise, each recorded break is cut out of the ranges before valuing.
		If Not model.Model.ReduceByBreaktime Then

			Return GetValue(model.Model, time, ranges, employment, surchargeGroup, groupResults)

		ElseIf Not GetUseBreaks(time) Then

			' The flat break is subtracted after conversion by value type, so it reduces whatever
			' unit that type produces.
			Return GetValue(model.Model, time, ranges, employment, surchargeGroup, groupResults, breakDiff:=CDec(time.Break))

		Else

			For index = 0 To time.Breaks.Count - 1
				' Each pass cuts one break out of the ranges left by the previous pass.
				ranges = GetCuttedRanges(ranges, time.Breaks(index))
			Next
			Return GetValue(model.Model, time, ranges, employment, surchargeGroup, groupResults)

		End If


	End Function

	Private Shared Function GetUseBreaks(time As Worktime) As Boolean
		Select Case time.BreakSource
			Case HumanResourcesEnums.EPausenberücksichtigung.Pausen
				Return True
			' These sources use the individual breaks only if their rounded sum reaches the break
			' total within 0.01. Example: breaks of 0.25 and 0.25 cover a total of 0.5, but a
			' single 0.25 does not, so the flat total is deducted instead.
			Case HumanResourcesEnums.EPausenberücksichtigung.Übersteuern, HumanResourcesEnums.EPausenberücksichtigung.Zeiten
				Dim breakHours As Double = 0
				For index = 0 To time.Breaks.Count - 1
					breakHours += time.Breaks(index).Hours
				Next
				Return (Math.Round(breakHours, 2) >= time.Break - 0.01)
			Case HumanResourcesEnums.EPausenberücksichtigung.Übersteuerpausen
				Return True

			' Any other source falls back to the flat break deduction.
			Case Else
				Return False

		End Select
	End Function

	Private Shared Function GetValue(model As SettlementModel, time As Worktime, ranges As IEnumerable(Of TimeRange), employment As Employment) As Decimal
		Dim hours As Double
		For Each range In ranges
			hours += range.Hours
		Next
		' No hours left inside the ranges means no value, for every value type, including
		' frequency and commute.
		If hours = 0 Then
			Return 0
		End If
		Select Case model.ValueType
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Häufigkeit
				' Häufigkeit pays 1 per qualifying worktime, whatever its length.
				Return 1
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Wegzeiten
				Return CDec(time.Commute)
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Stunden
				' Only the Stunden type uses the range hours themselves, rounded half away from
				' zero.
				Return CDec(Math.Round(hours, 2, MidpointRounding.AwayFromZero))
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.VermittlerProvision
				Return CDec(Math.Round(time.Sales * (time.ProvisionPercent / 100), 2))
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Vorschuss
				Return CDec(time.UpfrontMoney)
			Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Fixum
				' Fixum tops commission up to the guaranteed wage. Example: sales of 1000 at 5
				' percent give 50; with a guaranteed wage of 80 the value is 30.00, and a
				' commission of 80 or more gives 0.
				Dim commission As Double = (time.Sales * (time.ProvisionPercent / 100))
				If commission >= employment.GuaranteedWage Then
					Return 0
				End If
				Return CDec(Math.Round(employment.GuaranteedWage - commission, 2))

			Case Else
				Return 0
		End Select
	End Function

End Class
End Namespace
