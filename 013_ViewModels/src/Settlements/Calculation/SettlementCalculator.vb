' Turns one employment's assigned settlement models into settlement results for one batch. Each
' model is run through the calculator that matches its source type. Assignments are sorted, then
' walked in order. Consecutive models in the same dependency group share a list of the assignments
' that already produced results, plus those results, so worktime and performance models can build
' on earlier ones. When a group closes, its results go to the output and are written into the
' employment's settlement sources. Each raw value gets a factor and a final value, and the
' finished list is sorted by model sort id and name.
Imports HumanResourcesEnums
Imports Models.Settlements

Namespace Settlements.Calculation
Public Class SettlementCalculator

#Region "Fields"

    ''' <summary>
    ''' One shared instance serves every call. It only orders the finished results and keeps no
    ''' state.
    ''' </summary>
    Private Shared ReadOnly _resultsComparer As New ResultComparer

    ''' <summary>
    ''' Used in place of a Nothing holiday list, so the calculators always receive a sequence.
    ''' </summary>
    Private Shared ReadOnly EMPTY_HOLIDAYS As IEnumerable(Of Date) = New Date() {}

    ''' <summary>
    ''' One instance of each calculator is shared by every call to this class.
    ''' </summary>
    Private Shared ReadOnly _worktimeCalculator As New WorktimeCalculator
    Private Shared ReadOnly _absencesCalculator As New AbsencesCalculator
    Private Shared ReadOnly _overtimeCalculator As New OvertimeCalculator
    Private Shared ReadOnly _bookingsCalculator As New BookingsCalculator
    Private Shared ReadOnly _compensationsCalculator As New CompensationsCalculator
    Private Shared ReadOnly _performancesCalculator As New PerformancesCalculator

    ''' <summary>
    ''' Passed for the source lists a result does not use, so every Used property on a ModelResult
    ''' is set to a list and never to Nothing.
    ''' </summary>
    Private Shared ReadOnly EMPTY_WORKTIMES As WorktimeResult() = {}
    Private Shared ReadOnly EMPTY_ABSENCES As AbsenceResult() = {}
    Private Shared ReadOnly EMPTY_BOOKINGS As BookingResult() = {}
    Private Shared ReadOnly EMPTY_COMPENSATIONS As CompensationResult() = {}
    Private Shared ReadOnly EMPTY_PERFORMANCES As PerformanceResult() = {}
    Private Shared ReadOnly EMPTY_SETTLEMENT_SOURCES As SettlementSourceResult() = {}
    Private Shared ReadOnly EMPTY_WAGE_ELEMENTS_SOURCES As WageElementResult() = {}

#End Region

#Region "Calculation"

    ''' <summary>
    ''' Public entry point. Batch and employment must not be Nothing, while the holiday lists and
    ''' the surcharge group dictionary may be. Results come back ordered by the model sort id and
    ''' then by the model name.
    ''' </summary>
    Public Shared Function CalculateResult(batch As Batch, employment As Employment, holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date), surchargeGroups As Dictionary(Of Guid, SurchargeGroup)) As IList(Of ModelResult)

        If batch Is Nothing Then Throw New ArgumentNullException(NameOf(batch))
        If employment Is Nothing Then Throw New ArgumentNullException(NameOf(employment))

        ' With no assigned models, the method returns before any sorting or any write to the
        ' employment's settlement sources.
        If employment.AssignedModels.Count = 0 Then Return New List(Of ModelResult)

        Dim results = GetResults(batch, employment, holidays1, holidays2, surchargeGroups)

        ' Sorting waits until every group is done, because the group logic relies on the
        ' dependency order and not on the display order.
        results.Sort(_resultsComparer)

        Return results
    End Function

    ''' <summary>
    ''' Walks the sorted assignments and cuts them into dependency groups. A new group starts
    ''' whenever a model is not in the same dependency group as the previous model. Results of the
    ''' finished group are flushed to the output and written as settlement sources before the first
    ''' model of the new group is calculated.
    ''' </summary>
    Private Shared Function GetResults(batch As Batch, employment As Employment, holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date), surchargeGroups As Dictionary(Of Guid, SurchargeGroup)) As List(Of ModelResult)
        holidays1 = If(holidays1, EMPTY_HOLIDAYS)
        holidays2 = If(holidays2, EMPTY_HOLIDAYS)

        ' The sorted order decides both the group boundaries and which earlier models count as
        ' dependencies.
        Dim sortedAssignment = GetSortedModels(employment)

        ' calculationGroup holds only the assignments in the current group that produced at least
        ' one result. groupResults holds their results, and both are handed to later models of the
        ' same group.
        Dim calculationGroup As New List(Of ModelAssignment)
        Dim groupResults As New List(Of ModelResult)

        Dim lastSurchargeGroup As SurchargeGroup = Nothing
        Dim lastModel As SettlementModel = Nothing

        Dim allResults As New List(Of ModelResult)

        For i = 0 To sortedAssignment.Count - 1
            Dim assignment = sortedAssignment(i)

            ' On the first pass groupResults is empty, so this flush adds nothing and writes no
            ' source.
            If assignment.Model.IsSameDependencyGroup(lastModel) = False Then
                allResults.AddRange(groupResults)

                ' Results are written back into SettlementSources here, one whole group at a time,
                ' before later groups are calculated.
                For Each result In groupResults
                    AddSettlementSource(batch, employment, result)
                Next

                calculationGroup.Clear()
                groupResults.Clear()

                ' The surcharge group is resolved once per group, from the first model of that
                ' group. If the id is set but missing from the dictionary, the indexer throws.
                ' With no id, or no dictionary, later models get Nothing.
                lastSurchargeGroup = If(assignment.Model.SurchargeGroupId IsNot Nothing AndAlso surchargeGroups IsNot Nothing, surchargeGroups(assignment.Model.SurchargeGroupId.Value), Nothing)
            End If

            Dim modelResult = GetModelResult(batch, employment, assignment, calculationGroup, holidays1, holidays2, lastSurchargeGroup, groupResults)
            ' An assignment that yields Nothing or an empty list stays out of calculationGroup.
            ' Later models of the group therefore never see it as a dependency.
            If modelResult IsNot Nothing AndAlso modelResult.Count > 0 Then
                calculationGroup.Add(assignment)

                groupResults.AddRange(modelResult)
            End If

            ' lastModel moves on even when the model produced nothing, so group boundaries follow
            ' the sort order alone.
            lastModel = assignment.Model
        Next

        ' The last group has no following model to trigger its flush, so it is flushed here.
        For Each result In groupResults
            allResults.Add(result)
            AddSettlementSource(batch, employment, result)
        Next

        Return allResults
    End Function

    ''' <summary>
    ''' Orders the assignments by surcharge group id and then by dependency priority. Models sourced
    ''' from settlement data with a SourceUntil of zero are then pushed to the end. That lets them
    ''' run after every other group has written its settlement sources.
    ''' </summary>
    Private Shared Function GetSortedModels(employment As Employment) As List(Of ModelAssignment)
        Dim assignments = employment.AssignedModels.OrderBy(Function(x) x.Model.SurchargeGroupId).ThenBy(Function(x) x.Model.DependencyPrio).ToList()

        ' The loop runs backwards, so the items moved to the end are never visited again. Their
        ' relative order is reversed. For example, [A, S1, B, S2] becomes [A, B, S2, S1].
        For i = assignments.Count - 1 To 0 Step -1
            Dim assignment = assignments(i)
            If assignment.Model.SourceType = AbrechnungsmodellDatenquellen.Settlement AndAlso assignment.Model.SourceUntil = 0 Then
                assignments.RemoveAt(i)
                assignments.Add(assignment)
            End If
        Next

        Return assignments
    End Function

    ''' <summary>
    ''' Finds the settlement source for this batch and model, or creates one keyed by the result's
    ''' id. It then sets the source's Value to the result's factored value.
    ''' </summary>
    Private Shared Sub AddSettlementSource(batch As Batch, employment As Employment, result As ModelResult)
        Dim foundSource As SettlementSource = Nothing

        ' A linear search that stops at the first source matching both the batch and the model.
        For i = 0 To employment.SettlementSources.Count - 1
            Dim source = employment.SettlementSources(i)

            If source.BatchId = batch.Id AndAlso source.ModelId = result.ModelId Then
                foundSource = source
                Exit For
            End If
        Next

        If foundSource Is Nothing Then
            foundSource = New SettlementSource With {
                .BatchId = batch.Id,
                .BatchName = batch.Name,
                .BatchStart = batch.IntervalStart,
                .Id = result.ResultId,
                .ModelId = result.ModelId,
                .ModelColor = result.ModelColor,
                .ModelName = result.ModelName
              }
            employment.SettlementSources.Add(foundSource)
        End If

        ' When one model yields several results, as worktime models can, each call overwrites the
        ' same source, so the last result's factored value remains.
        foundSource.Value = result.FactoredValue
    End Sub

    ''' <summary>
    ''' Dispatches on the model's source type. A source type not listed here leaves the result as
    ''' Nothing, which the caller treats as no result.
    ''' </summary>
    Private Shared Function GetModelResult(batch As Batch, employment As Employment, assignment As ModelAssignment, calculationGroup As IList(Of ModelAssignment), holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date), surchargeGroup As SurchargeGroup, groupResults As List(Of ModelResult)) As IList(Of ModelResult)

        Dim result As IList(Of ModelResult) = Nothing

        Select Case assignment.Model.SourceType
            Case AbrechnungsmodellDatenquellen.Arbeitszeiten
                result = GetResultFromWorktimes(batch, employment, assignment, calculationGroup, holidays1, holidays2, surchargeGroup, groupResults)
            Case AbrechnungsmodellDatenquellen.Fehlzeiten
                result = GetResultFromAbsences(batch, employment, assignment, calculationGroup, holidays1, holidays2)
            Case AbrechnungsmodellDatenquellen.Überstunden
                result = GetResultFromOvertime(batch, employment, assignment, calculationGroup)
            Case AbrechnungsmodellDatenquellen.Zeitbuchungen
                result = GetResultFromBookings(batch, employment, assignment)
            Case AbrechnungsmodellDatenquellen.Kompensationen
                result = GetResultFromCompensations(batch, employment, assignment)
            Case AbrechnungsmodellDatenquellen.Leistungsdaten
                result = GetResultFromPerformance(batch, employment, assignment, surchargeGroup, groupResults)
            Case AbrechnungsmodellDatenquellen.Settlement
                result = GetResultFromSettlementSources(batch, employment, assignment.Model)
            Case AbrechnungsmodellDatenquellen.FolgeLandAuszahlung
                result = GetResultFromWageElements(batch, employment, assignment)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' The worktime calculator returns a collection of items, and each item becomes its own
    ''' ModelResult. Earlier dependent assignments and group results are passed in, so this model
    ''' can take account of them.
    ''' </summary>
    Private Shared Function GetResultFromWorktimes(batch As Batch, employment As Employment, assignment As ModelAssignment, calculationGroup As IList(Of ModelAssignment), holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date), surchargeGroup As SurchargeGroup, groupResults As List(Of ModelResult)) As List(Of ModelResult)
        Dim dependentAssignments = GetDependencyModelsWithHigherPriority(assignment.Model, calculationGroup, surchargeGroup)

        Dim result = _worktimeCalculator.Calculate(employment, assignment, dependentAssignments, holidays1, holidays2, surchargeGroup, groupResults)

        ' Nothing or an empty collection both count as no result.
        If result Is Nothing OrElse result.Count = 0 Then Return Nothing

        Dim settlementResults As New List(Of ModelResult)

        For Each r In result
            Dim modelResult = GetModelResult(batch, employment, assignment.Model, r.Value, AbrechnungsmodellDatenquellen.Arbeitszeiten, r.Results, EMPTY_ABSENCES, EMPTY_BOOKINGS, EMPTY_COMPENSATIONS, EMPTY_PERFORMANCES, EMPTY_SETTLEMENT_SOURCES, EMPTY_WAGE_ELEMENTS_SOURCES)
            settlementResults.Add(modelResult)
        Next

        Return settlementResults
    End Function

    ''' <summary>
    ''' Gives the dependencies only when the group already has productive members and the surcharge
    ''' group's selection is Alle. It takes the leading run of calculationGroup whose priority is
    ''' strictly lower than the model's. For example, priorities [1, 2, 2, 3] for a model of
    ''' priority 2 give only the first entry.
    ''' </summary>
    Private Shared Function GetDependencyModelsWithHigherPriority(model As SettlementModel, calculationGroup As IList(Of ModelAssignment), surchargeGroup As SurchargeGroup) As IList(Of ModelAssignment)
        If calculationGroup.Count = 0 OrElse surchargeGroup Is Nothing OrElse surchargeGroup.Selection <> ZuschlagsgruppenAuswahl.Alle Then Return New ModelAssignment() {}

        Dim dependentAssignments As New List(Of ModelAssignment)

        Dim i = 0
        ' calculationGroup keeps sort order, so priorities rise along it and the scan can stop at
        ' the first entry that is not lower.
        Do While i < calculationGroup.Count AndAlso calculationGroup(i).Model.DependencyPrio < model.DependencyPrio
            dependentAssignments.Add(calculationGroup(i))
            i += 1
        Loop

        Return dependentAssignments
    End Function

    Private Shared Function GetResultFromAbsences(batch As Batch, employment As Employment, assignment As ModelAssignment, calculationGroup As IList(Of ModelAssignment), holidays1 As IEnumerable(Of Date), holidays2 As IEnumerable(Of Date)) As IList(Of ModelResult)
        Dim result = _absencesCalculator.Calculate(employment, assignment, holidays1, holidays2)

        ' A factor of zero means no result. Any other factor, including a negative one, produces a
        ' single result.
        If result.factor <> 0 Then
            Return {GetModelResult(batch, employment, assignment.Model, result.factor, AbrechnungsmodellDatenquellen.Fehlzeiten, EMPTY_WORKTIMES, result.absences, EMPTY_BOOKINGS, EMPTY_COMPENSATIONS, EMPTY_PERFORMANCES, EMPTY_SETTLEMENT_SOURCES, EMPTY_WAGE_ELEMENTS_SOURCES)}
        End If

        Return Nothing
    End Function

    Private Shared Function GetResultFromOvertime(batch As Batch, employment As Employment, assignment As ModelAssignment, calculationGroup As IList(Of ModelAssignment)) As IList(Of ModelResult)
        Dim overtime = _overtimeCalculator.Calculate(employment, assignment)

        Dim value = overtime.value

        ' Overtime only produces a result when it is not negative and the model's threshold
        ' accepts it.
        If value >= 0 AndAlso assignment.Model.IsValueInThreshold(value) Then
            Return {GetModelResult(batch, employment, assignment.Model, overtime.value, AbrechnungsmodellDatenquellen.Überstunden, overtime.worktimes, overtime.absences, EMPTY_BOOKINGS, EMPTY_COMPENSATIONS, EMPTY_PERFORMANCES, EMPTY_SETTLEMENT_SOURCES, EMPTY_WAGE_ELEMENTS_SOURCES)}
        End If

        Return Nothing
    End Function

    Private Shared Function GetResultFromBookings(batch As Batch, employment As Employment, assignment As ModelAssignment) As IList(Of ModelResult)
        Dim bookings = _bookingsCalculator.Calculate(employment, assignment)

        ' A result needs both at least one booking and a non-zero value.
        If bookings.bookings Is Nothing OrElse bookings.bookings.Count = 0 OrElse bookings.value = 0 Then Return Nothing

        Return {GetModelResult(batch, employment, assignment.Model, bookings.value, AbrechnungsmodellDatenquellen.Zeitbuchungen, EMPTY_WORKTIMES, EMPTY_ABSENCES, bookings.bookings, EMPTY_COMPENSATIONS, EMPTY_PERFORMANCES, EMPTY_SETTLEMENT_SOURCES, EMPTY_WAGE_ELEMENTS_SOURCES)}
    End Function

    Private Shared Function GetResultFromCompensations(batch As Batch, employment As Employment, assignment As ModelAssignment) As IList(Of ModelResult)
        Dim compensations = _compensationsCalculator.Calculate(employment, assignment.Model)

        ' As with bookings, a result needs compensations to exist and a non-zero value.
        If compensations.compensations IsNot Nothing AndAlso compensations.compensations.Count > 0 AndAlso compensations.value <> 0 Then
            Return {GetModelResult(batch, employment, assignment.Model, compensations.value, AbrechnungsmodellDatenquellen.Kompensationen, EMPTY_WORKTIMES, EMPTY_ABSENCES, EMPTY_BOOKINGS, compensations.compensations, EMPTY_PERFORMANCES, EMPTY_SETTLEMENT_SOURCES, EMPTY_WAGE_ELEMENTS_SOURCES)}
        End If

        Return Nothing
    End Function

    Private Shared Function GetResultFromPerformance(batch As Batch, employment As Employment, assignment As ModelAssignment, surchargeGroup As SurchargeGroup, groupResults As List(Of ModelResult)) As IList(Of ModelResult)
        Dim performances = _performancesCalculator.Calculate(employment, assignment, surchargeGroup, groupResults)

        ' A result is skipped only when both the value is zero and no performances were used. A
        ' zero value with performances still yields a result.
        If performances.value = 0 AndAlso performances.performances.Count = 0 Then Return Nothing

        Return {GetModelResult(batch, employment, assignment.Model, performances.value, assignment.Model.SourceType, EMPTY_WORKTIMES, EMPTY_ABSENCES, EMPTY_BOOKINGS, EMPTY_COMPENSATIONS, performances.performances, EMPTY_SETTLEMENT_SOURCES, EMPTY_WAGE_ELEMENTS_SOURCES)}
    End Function

    Private Shared Function GetResultFromSettlementSources(batch As Batch, employment As Employment, model As SettlementModel) As IList(Of ModelResult)
        Dim values = SettlementSourcesCalculator.Calculate(batch, model, employment)

        ' A zero value, or no contributing settlement sources, means no result.
        If values.value = 0 OrElse values.settlementSources.Count = 0 Then Return Nothing

        Dim modelResults As ModelResult = GetModelResult(batch, employment, model, values.value, AbrechnungsmodellDatenquellen.Settlement, EMPTY_WORKTIMES, EMPTY_ABSENCES, EMPTY_BOOKINGS, EMPTY_COMPENSATIONS, EMPTY_PERFORMANCES, values.settlementSources, EMPTY_WAGE_ELEMENTS_SOURCES)
        Return {modelResults}
    End Function

    Private Shared Function GetResultFromWageElements(batch As Batch, employment As Employment, assignment As ModelAssignment) As IList(Of ModelResult)
        Dim values = WageElementsCalculator.Calculate(batch, employment, assignment.Model)

        ' Only the value decides here. The wage element list is not checked.
        If values.value = 0 Then Return Nothing

        Return {GetModelResult(batch, employment, assignment.Model, values.value, AbrechnungsmodellDatenquellen.FolgeLandAuszahlung, EMPTY_WORKTIMES, EMPTY_ABSENCES, EMPTY_BOOKINGS, EMPTY_COMPENSATIONS, EMPTY_PERFORMANCES, EMPTY_SETTLEMENT_SOURCES, values.wageElements)}
    End Function

    ''' <summary>
    ''' Builds the finished result. The cost centre and cost unit follow the model's selection. The
    ''' factor and the value are derived separately, and FactoredValue is their product rounded to
    ''' two places, away from zero.
    ''' </summary>
    Private Shared Function GetModelResult(batch As Batch, employment As Employment, model As SettlementModel, sourceValue As Decimal, sourceType As AbrechnungsmodellDatenquellen, worktimes As IList(Of WorktimeResult), absences As IList(Of AbsenceResult), bookings As IList(Of BookingResult), compensations As IList(Of CompensationResult), performances As IList(Of PerformanceResult), settlementSources As IList(Of SettlementSourceResult), wageElements As IList(Of WageElementResult)) As ModelResult

        Dim costcenterId = GetCostcenterId(employment, model.CostcenterSelection)
        Dim costUnitId = GetCostUnitId(employment, model.CostUnitSelection)

        ' With Endkalkulation as the factor source and a value type other than Fehlzeiten, the
        ' factor and the value both come from the same end calculation. For example, a source
        ' value of 10 with one rule "multiply by constant 2" gives 20 and 20, so FactoredValue is
        ' 400.
        Dim factor = GetFactor(batch, employment, model, sourceValue)
        Dim value = GetValue(batch, model, employment, sourceValue)

        Return New ModelResult With {
            .CalculatedAt = Date.Now,
            .CostcenterId = costcenterId,
            .CostUnitId = costUnitId,
            .EmploymentId = employment.Id,
            .Factor = CSng(factor),
            .FactoredValue = Math.Round(value * factor, 2, MidpointRounding.AwayFromZero),
            .ModelColor = model.Color,
            .ModelDependencyPriority = model.DependencyPrio,
            .ModelId = model.SettlementModelUID,
            .ModelName = model.NameLong,
            .ModelSortId = model.SortId,
            .ModelSourceType = sourceType,
            .ModelSurchargeGroupId = model.SurchargeGroupId,
            .ModelSummaryType = model.ValueType,
            .ModelWageTypeKey = model.WageTypKey,
            .ResultId = Guid.NewGuid,
            .BatchId = batch.Id,
            .UsedAbsences = absences,
            .UsedBookings = bookings,
            .UsedCompensations = compensations,
            .UsedPerformances = performances,
            .UsedSettlementSources = settlementSources,
            .UsedWageElements = wageElements,
            .UsedWorktimes = worktimes,
            .Value = value
        }
    End Function

    ''' <summary>
    ''' Returns an empty string when the model takes its cost unit from neither the company nor the
    ''' business.
    ''' </summary>
    Private Shared Function GetCostUnitId(employment As Employment, selection As Kostenträgerquellen) As String
        Select Case selection
            Case Kostenträgerquellen.Firma : Return employment.CompanyCostUnitId
            Case Kostenträgerquellen.Sparte : Return employment.BusinessCostUnitId
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Returns 0 when the model does not use the employment's assignment or the employment has no
    ''' cost centre number.
    ''' </summary>
    Private Shared Function GetCostcenterId(employment As Employment, selection As Kostenstellenquellen) As Integer
        Select Case selection
            Case Kostenstellenquellen.Zuordnungen : Return employment.CostcenterNumber.GetValueOrDefault()
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Fix rounds the model's value factor to four places through Double. Periodenfaktoren
    ''' multiplies it by the hourly wage, so 18.5 times 1.25 gives 23.125. Any other source gives a
    ''' factor of 1.
    ''' </summary>
    Private Shared Function GetFactor(batch As Batch, employment As Employment, model As SettlementModel, value As Decimal) As Decimal
        Dim defaultFactor As Decimal = 1

        Select Case model.FactorSource
            Case HumanResourcesEnums.AbrechnungsmodellFaktorquellen.Fix
                Return CDec(Math.Round(CDbl(model.Valuefactor), 4))

            Case HumanResourcesEnums.AbrechnungsmodellFaktorquellen.Periodenfaktoren
                Return CDec(Math.Round(employment.HourlyWage * model.Valuefactor, 4))

            Case HumanResourcesEnums.AbrechnungsmodellFaktorquellen.Endkalkulation
                Return GetEndCalculatedValue(batch, employment, model, value)

            Case Else
                Return defaultFactor
        End Select
    End Function

    ''' <summary>
    ''' Applies the model's end value rules strictly in list order, with no operator precedence. For
    ''' example, 8 followed by "add 2" and "multiply 3" gives 30. Dividing by zero yields 0. An
    ''' empty rule list returns the input unrounded, while otherwise the result is rounded to two
    ''' places.
    ''' </summary>
    Private Shared Function GetEndCalculatedValue(batch As Batch, employment As Employment, model As SettlementModel, value As Decimal) As Decimal
        If model.EndValueCalculations.Count = 0 Then Return value

        Dim calculations = model.EndValueCalculations
        For i = 0 To calculations.Count - 1
            Dim calc = calculations(i)
            Dim currentFactor = GetCalculationFactor(batch, employment, model, calc)

            Select Case calc.Operator
                Case HumanResourcesEnums.Settlements.CalculationOperators.Addieren : value += currentFactor
                Case HumanResourcesEnums.Settlements.CalculationOperators.Dividieren : value = If(currentFactor = 0, 0D, value / currentFactor)
                Case HumanResourcesEnums.Settlements.CalculationOperators.Multiplizieren : value *= currentFactor
                Case HumanResourcesEnums.Settlements.CalculationOperators.Subtrahieren : value -= currentFactor
                Case Else
            End Select
        Next

        Return Math.Round(value, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Supplies the operand for one end value rule from a constant or from the employment's data.
    ''' Value types not listed here give 0, so multiply and divide then yield 0.
    ''' </summary>
    Private Shared Function GetCalculationFactor(batch As Batch, employment As Employment, model As SettlementModel, ByRef calc As EndValueCalculation) As Decimal
        Select Case calc.ValueType
            Case HumanResourcesEnums.Settlements.CalculationValueTypes.Konstante
                Return calc.Value

            Case HumanResourcesEnums.Settlements.CalculationValueTypes.Monatsfaktor
                Return CDec(employment.WorktimesCount)

            ' Adds up the days of absences whose type the model lists. An empty type list counts
            ' every absence.
            Case HumanResourcesEnums.Settlements.CalculationValueTypes.Fehlzeiten
                Dim absenceDays As Double = 0

                For Each absence In employment.Absences
                    If model.AbsenceTypes.Count = 0 OrElse model.AbsenceTypes.Contains(absence.TypeId) Then
                        absenceDays += absence.Days
                    End If
                Next

                Return CDec(absenceDays)

            ' Counts absence days of the listed types inside a window shifted back by whole
            ' months. For a batch from March 1 to March 31, with SourceFrom 2 and SourceUntil 0,
            ' the window runs from January 1 to March 31, both ends included.
            Case HumanResourcesEnums.Settlements.CalculationValueTypes.ZeitabgleichAbValue
                Dim fromAbValue = batch.IntervalStart.AddMonths(-model.SourceFrom)
                Dim untilAbValue = batch.IntervalEnd.AddMonths(-model.SourceUntil)
                Dim absentDaysCount As Integer = 0

                For Each absentDay In employment.AbsenceDays
                    If absentDay.Day >= fromAbValue AndAlso absentDay.Day <= untilAbValue Then
                        If model.AbsenceTypes.Count = 0 OrElse model.AbsenceTypes.Contains(absentDay.TypeId) Then
                            absentDaysCount += 1
                        End If
                    End If
                Next

                Return absentDaysCount

            ' Uses the same month-shifted window as above but counts work days, with no type
            ' filter.
            Case HumanResourcesEnums.Settlements.CalculationValueTypes.Zeitabgleich
                Dim fromAbValue = batch.IntervalStart.AddMonths(-model.SourceFrom)
                Dim untilAbValue = batch.IntervalEnd.AddMonths(-model.SourceUntil)
                Dim workDaysCount = 0

                For Each workDay In employment.WorkDays
                    If workDay >= fromAbValue AndAlso workDay <= untilAbValue Then
                        workDaysCount += 1
                    End If
                Next

                Return workDaysCount

            ' The worktime count plus the filtered absence days.
            Case HumanResourcesEnums.Settlements.CalculationValueTypes.MonatsfaktorPlusFehlzeiten
                Dim count As Double = employment.WorktimesCount

                For Each absence In employment.Absences
                    If model.AbsenceTypes.Count = 0 OrElse model.AbsenceTypes.Contains(absence.TypeId) Then
                        count += absence.Days
                    End If
                Next

                Return CDec(count)
            Case Else
                Return 0

        End Select
    End Function

    ''' <summary>
    ''' For Fehlzeiten the source value is ignored and the filtered absence days become the value.
    ''' Every other value type runs the source value through the end value rules.
    ''' </summary>
    Private Shared Function GetValue(batch As Batch, model As SettlementModel, employment As Employment, value As Decimal) As Decimal
        Select Case model.ValueType
            Case HumanResourcesEnums.AbrechnungsmodellWerteTypen.Fehlzeiten
                Dim absenceDays As Double = 0

                For Each absence In employment.Absences
                    If model.AbsenceTypes.Count = 0 OrElse model.AbsenceTypes.Contains(absence.TypeId) Then
                        absenceDays += absence.Days
                    End If
                Next

                Return CDec(absenceDays)

            Case Else
                Return GetEndCalculatedValue(batch, employment, model, value)
        End Select
    End Function

#End Region

#Region "Comparer"

    ''' <summary>
    ''' The sort id comparison is scaled by ten and added to the name comparison. When sort ids are
    ''' equal, only the culture-sensitive name comparison decides the order.
    ''' </summary>
    Private Class ResultComparer
        Implements IComparer(Of ModelResult)

        Public Function Compare(x As ModelResult, y As ModelResult) As Integer Implements IComparer(Of ModelResult).Compare
            Return x.ModelSortId.CompareTo(y.ModelSortId) * 10 + String.Compare(x.ModelName, y.ModelName)
        End Function
    End Class

#End Region

End Class
End Namespace
