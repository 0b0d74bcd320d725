Imports HumanResourcesEnums
Imports Models.Settlements
Imports ViewModels.Settlements.Calculation
Imports Xunit

Namespace ViewModelsHR
    Public Class SettlementCalculatorTests

        ''' <summary>
        ''' The settlement period is March 2024, up to the last second of the 31st; the date and
        ''' validity checks in these tests are measured against it.
        ''' </summary>
        Private Shared ReadOnly Batch As New Batch With {.Id = Guid.NewGuid, .Name = "März", .IntervalStart = #2024-03-01#, .IntervalEnd = #2024-03-31 23:59:59#}

        ''' <summary>
        ''' Each model has a fixed factor, applies on all seven weekdays and counts only the window
        ''' from 06:00 to 20:00.
        ''' </summary>
        Private Shared Function NewModel(source As AbrechnungsmodellDatenquellen, valueType As AbrechnungsmodellWerteTypen, factor As Single) As SettlementModel
            Return New SettlementModel With {
                .SettlementModelUID = Guid.NewGuid, .NameLong = source.ToString(), .SourceType = source, .ValueType = valueType,
                .FactorSource = AbrechnungsmodellFaktorquellen.Fix, .Valuefactor = factor,
                .Mo = True, .Tu = True, .We = True, .Th = True, .Fr = True, .Sa = True, .Su = True,
                .IntervalStart = New TimeSpan(6, 0, 0), .IntervalEnd = New TimeSpan(20, 0, 0)}
        End Function

        Private Shared Function Calculate(employment As Employment, ParamArray models As SettlementModel()) As IList(Of ModelResult)
            Return Calculate(Nothing, employment, models)
        End Function

        ''' <summary>
        ''' Gives the employment a new id, clears its settlement sources so each call starts afresh,
        ''' and assigns the models in the given order. A surcharge group is passed in a dictionary
        ''' keyed by its id, and Nothing is passed without a group.
        ''' </summary>
        Private Shared Function Calculate(surchargeGroup As SurchargeGroup, employment As Employment, ParamArray models As SettlementModel()) As IList(Of ModelResult)
            employment.Id = Guid.NewGuid
            employment.SettlementSources = Nothing
            employment.AssignedModels = models.Select(Function(m) New ModelAssignment With {.Model = m, .EmploymentId = employment.Id}).ToList()
            Dim groups = If(surchargeGroup Is Nothing, Nothing, New Dictionary(Of Guid, SurchargeGroup) From {{surchargeGroup.Id, surchargeGroup}})
            Return SettlementCalculator.CalculateResult(Batch, employment, Nothing, Nothing, groups)
        End Function

        ''' <summary>
        ''' Worktimes built here are in the Ausgewählt state, and WorkedHours is the span; for
        ''' example, 04:00 to 12:00 gives 8.
        ''' </summary>
        Private Shared Function NewWorktime(start As Date, [end] As Date) As Worktime
            Return New Worktime With {.State = ZeitenStatusEinsatz.Ausgewählt, .WorkStart = start, .WorkEnd = [end], .WorkedHours = ([end] - start).TotalHours}
        End Function

        <Fact>
        Public Sub Worktimes_CountOnlyHoursInsideTheModelWindow_AndWriteTheSettlementSource()
            ' 04:00 to 12:00 against the 06:00 to 20:00 window leaves 6 hours, and multiplying by
            ' the factor 1.5 gives 9.
            Dim employment As New Employment With {.Worktimes = New List(Of Worktime) From {NewWorktime(#2024-03-04 04:00#, #2024-03-04 12:00#)}}
            Dim model = NewModel(AbrechnungsmodellDatenquellen.Arbeitszeiten, AbrechnungsmodellWerteTypen.Stunden, 1.5F)

            Dim result = Calculate(employment, model).Single()

            Assert.Equal(6D, result.Value)
            Assert.Equal(9D, result.FactoredValue)
            Assert.Equal(1, result.UsedWorktimes.Count)
            ' The calculation records each model's factored value in the employment's settlement
            ' sources under the model's id.
            Assert.Equal(9D, employment.SettlementSources.Single(Function(s) s.ModelId = model.SettlementModelUID).Value)
        End Sub

        <Fact>
        Public Sub SurchargeGroup_PaysALaterModelOnlyTheDifferenceToTheEarlierOnes_UnlessEachIsPaidAlone()
            Dim group As New SurchargeGroup With {.Id = Guid.NewGuid, .Selection = ZuschlagsgruppenAuswahl.Differenzbetrachtung}
            Dim night = NewModel(AbrechnungsmodellDatenquellen.Arbeitszeiten, AbrechnungsmodellWerteTypen.Stunden, 1)
            Dim sunday = NewModel(AbrechnungsmodellDatenquellen.Arbeitszeiten, AbrechnungsmodellWerteTypen.Stunden, 1.5F)
            For Each m In {night, sunday}
                m.SurchargeGroupId = group.Id
                ' Both models get matching sort and dependency numbers, so night comes before
                ' sunday.
                m.SortId = If(m Is night, 1, 2)
                m.DependencyPrio = m.SortId
            Next
            ' 10 March 2024 is a Sunday, and the 8 hours fall wholly inside the window.
            Dim time = NewWorktime(#2024-03-10 08:00#, #2024-03-10 16:00#)
            time.Id = Guid.NewGuid
            Dim employment As New Employment With {.Worktimes = New List(Of Worktime) From {time}}

            ' night pays 8 × 1 = 8; sunday alone would pay 8 × 1.5 = 12, so it pays the difference
            ' of 4, turned back into 4 / 1.5 ≈ 2.67 hours. Since 2.67 × 1.5 = 4.005 is expected as
            ' 4.01, the hours are rounded before the factor is applied again.
            Dim results = Calculate(group, employment, night, sunday)
            Assert.Equal({8D, 4.01D}, results.Select(Function(r) r.FactoredValue))
            Assert.Equal(2.67D, results(1).Value)

            ' When each model is paid alone, both get their full amounts: 8 and 12.
            group.Selection = ZuschlagsgruppenAuswahl.Einzeln
            Assert.Equal({8D, 12D}, Calculate(group, employment, night, sunday).Select(Function(r) r.FactoredValue))
        End Sub

        <Fact>
        Public Sub SurchargeGroup_PaysAThirdModelTheDifferenceToWhatTheEarlierOnesPaid()
            Dim group As New SurchargeGroup With {.Id = Guid.NewGuid, .Selection = ZuschlagsgruppenAuswahl.Differenzbetrachtung}
            ' Three models at factors 1, 1.5 and 2, ordered 1 to 3 by DependencyPrio alone.
            Dim models = {1.0F, 1.5F, 2.0F}.Select(Function(f) NewModel(AbrechnungsmodellDatenquellen.Arbeitszeiten, AbrechnungsmodellWerteTypen.Stunden, f)).ToArray()
            For i = 0 To 2
                models(i).SurchargeGroupId = group.Id
                models(i).DependencyPrio = i + 1
            Next
            Dim time = NewWorktime(#2024-03-10 08:00#, #2024-03-10 16:00#)
            time.Id = Guid.NewGuid

            ' The third model alone would pay 8 × 2 = 16; less the 12 the first two cover, 4
            ' remain, so the second model's rounding to 4.01 does not shift the third.
            Dim results = Calculate(group, New Employment With {.Worktimes = New List(Of Worktime) From {time}}, models)

            Assert.Equal({8D, 4.01D, 4D}, results.Select(Function(r) r.FactoredValue).ToArray())
        End Sub

        <Fact>
        Public Sub Absences_SumRoundedHoursOfTheModelsTypesOnly()
            Dim sick = Guid.NewGuid
            ' Only the 7.456 hours of the model's absence type count; they are rounded to 7.46 and
            ' doubled by the factor to 14.92.
            Dim employment As New Employment With {.Absences = {
                New Absence With {.Day = #2024-03-05#, .Hours = 7.456, .TypeId = sick},
                New Absence With {.Day = #2024-03-06#, .Hours = 8, .TypeId = Guid.NewGuid}}}
            Dim model = NewModel(AbrechnungsmodellDatenquellen.Fehlzeiten, AbrechnungsmodellWerteTypen.Stunden, 2)
            model.AbsenceTypes.Add(sick)

            Dim result = Calculate(employment, model).Single()

            Assert.Equal(7.46D, result.Value)
            Assert.Equal(14.92D, result.FactoredValue)
            Assert.Equal(1, result.UsedAbsences.Count)
        End Sub

        <Fact>
        Public Sub Overtime_IsWorkedAndAbsentHoursOverTheMonthlyHoursLessIncludedOvertime()
            ' The worktime from 4 March 06:00 to 11 March 08:00 is 170 hours, uncut by the model
            ' window. With the 10 absent hours that makes 180, which is 20 over the 160 monthly
            ' hours, and subtracting the 5 included overtime hours leaves 15.
            Dim employment As New Employment With {.MonthlyHours = 160, .IncludedOvertime = 5,
                .Worktimes = New List(Of Worktime) From {NewWorktime(#2024-03-04 06:00#, #2024-03-11 08:00#)},
                .Absences = {New Absence With {.Day = #2024-03-12#, .Hours = 10}}}
            Dim model = NewModel(AbrechnungsmodellDatenquellen.Überstunden, AbrechnungsmodellWerteTypen.Stunden, 1)
            model.OvertimeComparison = MehrarbeitsVergleiche.Monatsstunden
            model.ReduceByIncludedOvertime = True

            Dim result = Calculate(employment, model).Single()

            Assert.Equal(15D, result.Value)
            ' With a maximum of 10 below the value of 15, the model yields no result at all rather
            ' than a capped one.
            model.SummaryThresholdMaximum = 10
            Assert.Empty(Calculate(employment, model))
        End Sub

        <Fact>
        Public Sub Performances_OfTheModelsTypesArePaidAtTheFactor()
            Dim piecework = Guid.NewGuid
            Dim time = NewWorktime(#2024-03-04 08:00#, #2024-03-04 12:00#)
            ' Only the piecework performance counts: its value 3 times its own factor 1.5 gives
            ' 4.5, and times the model factor 2 gives 9.
            time.Performances.Add(New WorktimePerformance With {.TypeId = piecework, .Value = 3, .Factor = 1.5F})
            time.Performances.Add(New WorktimePerformance With {.TypeId = Guid.NewGuid, .Value = 100, .Factor = 1})
            Dim model = NewModel(AbrechnungsmodellDatenquellen.Leistungsdaten, AbrechnungsmodellWerteTypen.Stunden, 2)
            model.PerformanceTypes.Add(piecework)

            Dim result = Calculate(New Employment With {.Worktimes = New List(Of Worktime) From {time}}, model).Single()

            Assert.Equal(4.5D, result.Value)
            Assert.Equal(9D, result.FactoredValue)
            Assert.Equal(1, result.UsedPerformances.Count)
        End Sub

        <Fact>
        Public Sub HighestValueGroup_PaysAPerformanceToEachModelWhileTheGroupHasUsableModelsLeft()
            ' In this mode, with two usable models, the same performance is paid to both models: 3
            ' × 1 = 3 and 3 × 2 = 6.
            Dim group As New SurchargeGroup With {.Id = Guid.NewGuid, .Selection = ZuschlagsgruppenAuswahl.Höchstbetrag, .UsableModels = 2}
            Dim piecework = Guid.NewGuid
            Dim time = NewWorktime(#2024-03-04 08:00#, #2024-03-04 12:00#)
            time.Id = Guid.NewGuid
            time.Performances.Add(New WorktimePerformance With {.Id = Guid.NewGuid, .TimeId = time.Id, .TypeId = piecework, .Value = 3, .Factor = 1})
            Dim first = NewModel(AbrechnungsmodellDatenquellen.Leistungsdaten, AbrechnungsmodellWerteTypen.Stunden, 1)
            Dim second = NewModel(AbrechnungsmodellDatenquellen.Leistungsdaten, AbrechnungsmodellWerteTypen.Stunden, 2)
            For Each m In {first, second}
                m.PerformanceTypes.Add(piecework)
                m.SurchargeGroupId = group.Id
                m.DependencyPrio = If(m Is first, 1, 2)
            Next

            Dim results = Calculate(group, New Employment With {.Worktimes = New List(Of Worktime) From {time}}, first, second)

            Assert.Equal({3D, 6D}, results.Select(Function(r) r.FactoredValue))
        End Sub

        <Fact>
        Public Sub Bookings_OfTheModelsMoneyAccountAreNetted_AndNegativeValuesTurnedWhenAsked()
            Dim cash = Guid.NewGuid
            ' The cash account's bookings net to 20 − 50 = −30, and the 1000 on another account is
            ' ignored.
            Dim employment As New Employment With {.Bookings = New List(Of Booking) From {
                New Booking With {.MoneyAccountId = cash, .Income = 0, .Expenses = 50},
                New Booking With {.MoneyAccountId = cash, .Income = 20, .Expenses = 0},
                New Booking With {.MoneyAccountId = Guid.NewGuid, .Income = 1000}}}
            Dim model = NewModel(AbrechnungsmodellDatenquellen.Zeitbuchungen, AbrechnungsmodellWerteTypen.Stunden, 1)
            model.MoneyAccountId = cash

            Assert.Equal(-30D, Calculate(employment, model).Single().Value)
            ' Turning negatives makes the 50 expense count as +50 before summing, giving 50 + 20 =
            ' 70 rather than turning the net −30 into 30.
            model.NegateValues = WerteUmkehren.Negative
            Assert.Equal(70D, Calculate(employment, model).Single().Value)
        End Sub

        <Fact>
        Public Sub Compensations_OfTheModelAreSummed()
            Dim model = NewModel(AbrechnungsmodellDatenquellen.Kompensationen, AbrechnungsmodellWerteTypen.Stunden, 1)
            ' Only compensations of this model count, 2.5 + 1.25 = 3.75; the 8 hours belong to
            ' another model.
            Dim employment As New Employment With {.Compensations = New List(Of Compensation) From {
                New Compensation With {.Hours = 2.5, .SettlementModelId = model.SettlementModelUID},
                New Compensation With {.Hours = 1.25, .SettlementModelId = model.SettlementModelUID},
                New Compensation With {.Hours = 8, .SettlementModelId = Guid.NewGuid}}}

            Dim result = Calculate(employment, model).Single()

            Assert.Equal(3.75D, result.Value)
            Assert.Equal(2, result.UsedCompensations.Count)
        End Sub

        <Fact>
        Public Sub WageElements_ValidInTheBatchOfTheModelAreSummed()
            Dim bonus = Guid.NewGuid
            Dim model = NewModel(AbrechnungsmodellDatenquellen.FolgeLandAuszahlung, AbrechnungsmodellWerteTypen.Stunden, 1)
            model.WageElementIds.Add(bonus)
            ' Against the March batch, the open-ended element from January and the one from 15
            ' March to 15 April are valid, while the one ending 29 February is not; 12.345 + 0.001
            ' = 12.346 rounds to 12.35.
            Dim employment As New Employment With {.WageElements = New List(Of WageElement) From {
                New WageElement With {.WageElementId = bonus, .Value = 12.345, .ValidFrom = #2024-01-01#},
                New WageElement With {.WageElementId = bonus, .Value = 0.001, .ValidFrom = #2024-03-15#, .ValidUntil = #2024-04-15#},
                New WageElement With {.WageElementId = bonus, .Value = 100, .ValidFrom = #2024-01-01#, .ValidUntil = #2024-02-29#}}}

            Dim result = Calculate(employment, model).Single()

            Assert.Equal(12.35D, result.Value)
            Assert.Equal(2, result.UsedWageElements.Count)
        End Sub

        <Fact>
        Public Sub EndValue_RunsTheStepsInListOrder_AndDividingByZeroGivesZero()
            Dim model = NewModel(AbrechnungsmodellDatenquellen.Kompensationen, AbrechnungsmodellWerteTypen.Stunden, 1)
            ' The steps apply in list order to the 10 compensation hours: (10 + 2) × 3 = 36, not
            ' 10 + 2 × 3 = 16.
            model.EndValueCalculations.Add(New EndValueCalculation With {.Operator = Settlements.CalculationOperators.Addieren, .ValueType = Settlements.CalculationValueTypes.Konstante, .Value = 2})
            model.EndValueCalculations.Add(New EndValueCalculation With {.Operator = Settlements.CalculationOperators.Multiplizieren, .ValueType = Settlements.CalculationValueTypes.Konstante, .Value = 3})
            Dim employment As New Employment With {.Compensations = New List(Of Compensation) From {New Compensation With {.Hours = 10, .SettlementModelId = model.SettlementModelUID}}}

            Assert.Equal(36D, Calculate(employment, model).Single().Value)
            ' A final division by 0 turns the value into 0 instead of raising an error.
            model.EndValueCalculations.Add(New EndValueCalculation With {.Operator = Settlements.CalculationOperators.Dividieren, .ValueType = Settlements.CalculationValueTypes.Konstante, .Value = 0})
            Assert.Equal(0D, Calculate(employment, model).Single().Value)
        End Sub

    End Class
End Namespace
