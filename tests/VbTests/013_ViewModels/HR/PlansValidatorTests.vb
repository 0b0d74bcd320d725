Imports System.Linq.Expressions
Imports Models.Employees
Imports Models.Plans
Imports Models.Plans.Validation
Imports Models.Repositories
Imports ViewModels.Plans.Validation
Imports Plan = Models.Plans.Plan
Imports IPlansRepository = Models.Plans.IPlansRepository
Imports Xunit

Namespace ViewModelsHR
    Public Class PlansValidatorTests

        ''' <summary>
        ''' The stored employments and plans the program hands the plan check through its
        ''' repositories; only the reads the check makes are served.
        ''' </summary>
        Private Class StoredData
            Implements IEmploymentsRepository, IEmploymentUsabilitiesRepository, IPlansRepository, IPlanValidationRulesRepository

            ''' <summary>
            ''' Each test fills these lists before the validator runs; GetEmployments by ids and the
            ''' ranged GetPlans read them.
            ''' </summary>
            Public Employments As New List(Of Employment)
            Public Plans As New List(Of Plan)

            ''' <summary>
            ''' Returns the stored employments whose EmploymentUID is among the given ids, as a new
            ''' list.
            ''' </summary>
            Public Function GetEmployments(employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetEmployments
                Return Employments.Where(Function(e) employmentIds.Contains(e.EmploymentUID)).ToList()
            End Function
            ''' <summary>
            ''' No usabilities are stored, and no validation rules below, so the validator receives
            ''' nothing from these two sources.
            ''' </summary>
            Public Function GetEmploymentUsabilities(employmentIds As IEnumerable(Of Guid), Optional includeEmploymentDefaults As Boolean = True) As IList(Of EmploymentUsability) Implements IEmploymentUsabilitiesRepository.GetEmploymentUsabilities
                Return New List(Of EmploymentUsability)
            End Function
            ''' <summary>
            ''' Returns the stored plans of the given employments whose Day lies in the interval,
            ''' both ends included, and whose id is not in exclude.
            ''' </summary>
            Public Function GetPlans(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, Optional exclude As IEnumerable(Of Guid) = Nothing) As IList(Of Plan) Implements IPlansRepository.GetPlans
                Return Plans.Where(Function(p) employmentIds.Contains(p.EmploymentId) AndAlso p.Day >= intervalStart AndAlso p.Day <= intervalEnd AndAlso Not exclude.Contains(p.PlanId)).ToList()
            End Function
            Public Function GetValidationRules() As IList(Of PlanValidationRule) Implements IPlanValidationRulesRepository.GetValidationRules
                Return New List(Of PlanValidationRule)
            End Function

            ''' <summary>
            ''' Every remaining member throws NotSupportedException, so a read the check is not
            ''' expected to make fails the test instead of quietly returning empty data.
            ''' </summary>
            Public Function GetEmployments(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), day As Date, exclude As IEnumerable(Of Guid)) As IList(Of Employment) Implements IEmploymentsRepository.GetEmployments
                Throw New NotSupportedException()
            End Function
            Public Function GetEmployments(query As IQuery(Of Employment)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetEmployments
                Throw New NotSupportedException()
            End Function
            Public Function GetEmployment(id As Guid) As Employment Implements IEmploymentsRepository.GetEmployment
                Throw New NotSupportedException()
            End Function
            Public Function GetEmployments() As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetEmployments
                Throw New NotSupportedException()
            End Function
            Public Function GetEmployments(sourceTyp As EmploymentSourceTyp, sourceId As Guid, Optional exclude As IEnumerable(Of Guid) = Nothing) As IList(Of Employment) Implements IEmploymentsRepository.GetEmployments
                Throw New NotSupportedException()
            End Function
            Public Function GetTeamsEmployments(teamIds As IEnumerable(Of Guid)) As IEnumerable(Of Employment) Implements IEmploymentsRepository.GetTeamsEmployments
                Throw New NotSupportedException()
            End Function
            Public Function GetEmploymentUsabilities(employmentId As Guid, Optional includeEmploymentDefaults As Boolean = True) As IList(Of EmploymentUsability) Implements IEmploymentUsabilitiesRepository.GetEmploymentUsabilities
                Throw New NotSupportedException()
            End Function
            Public Sub Add(plan As Plan) Implements IPlansRepository.Add
                Throw New NotSupportedException()
            End Sub
            Public Sub Delete(plan As Plan) Implements IPlansRepository.Delete
                Throw New NotSupportedException()
            End Sub
            Public Sub MarkAsChanged(plan As Plan) Implements IPlansRepository.MarkAsChanged
                Throw New NotSupportedException()
            End Sub
            Public Sub ClearChanges() Implements IPlansRepository.ClearChanges
                Throw New NotSupportedException()
            End Sub
            Public Function GetPlan(id As Guid) As Plan Implements IPlansRepository.GetPlan
                Throw New NotSupportedException()
            End Function
            Public Function GetPlans(ids As IEnumerable(Of Guid)) As IList(Of Plan) Implements IPlansRepository.GetPlans
                Throw New NotSupportedException()
            End Function
            Public Function GetEventPlans(eventId As Guid) As IList(Of Plan) Implements IPlansRepository.GetEventPlans
                Throw New NotSupportedException()
            End Function
            Public Function GetEventPlans(eventId As Guid, intervalStart As Date, intervalEnd As Date, Optional except As IEnumerable(Of Guid) = Nothing) As IList(Of Plan) Implements IPlansRepository.GetEventPlans
                Throw New NotSupportedException()
            End Function
            Public Function GetEventPlans(eventIds As IEnumerable(Of Guid), day As Date, except As IEnumerable(Of Guid)) As IList(Of Plan) Implements IPlansRepository.GetEventPlans
                Throw New NotSupportedException()
            End Function
            Public Sub SetPlanLinkInformation(plan As Plan) Implements IPlansRepository.SetPlanLinkInformation
                Throw New NotSupportedException()
            End Sub
            ''' <summary>
            ''' These members belong to IPlansLocalStorage; since the class lists only
            ''' IPlansRepository, that interface has to extend it.
            ''' </summary>
            Public Function GetLocalEventPlans(eventId As Guid, intervalStart As Date, intervalEnd As Date) As IList(Of Plan) Implements IPlansLocalStorage.GetLocalEventPlans
                Throw New NotSupportedException()
            End Function
            Public Function GetLocalPlans(query As Expression(Of Func(Of Plan, Boolean))) As IList(Of Plan) Implements IPlansLocalStorage.GetLocalPlans
                Throw New NotSupportedException()
            End Function
        End Class

        ''' <summary>
        ''' Day is the date part of the start, and Hours is the span; for example, 08:00 to 14:00
        ''' gives 6.
        ''' </summary>
        Private Shared Function NewPlan(employmentId As Guid, from As Date, until As Date) As Plan
            Return New Plan With {.PlanId = Guid.NewGuid, .EmploymentId = employmentId, .Day = from.Date, .From = from, .Until = until, .Hours = (until - from).TotalHours}
        End Function

        ''' <summary>
        ''' The single StoredData instance serves as all four repositories of the validation data
        ''' source.
        ''' </summary>
        Private Shared Function NewValidator(data As StoredData) As PlansValidator
            Return New PlansValidator(New PlansValidationDataSource(data, data, data, data))
        End Function

        <Fact>
        Public Sub GetPlanValidationProblems_MarksWhichEndOfAPlanOverlapsAnotherOfTheSameEmployment()
            Dim anna = Guid.NewGuid
            ' early (08 to 12) and late (11 to 14) overlap from 11 to 12: early only at its end,
            ' late only at its start.
            Dim early = NewPlan(anna, #2024-03-04 08:00#, #2024-03-04 12:00#)
            Dim late = NewPlan(anna, #2024-03-04 11:00#, #2024-03-04 14:00#)
            ' inside (09 to 10) lies wholly within around (08 to 12), so its start and end both
            ' overlap and are flagged together on its single overlapping.
            Dim inside = NewPlan(anna, #2024-03-05 09:00#, #2024-03-05 10:00#)
            Dim around = NewPlan(anna, #2024-03-05 08:00#, #2024-03-05 12:00#)
            ' This plan has the same times as early but belongs to another employment, so it
            ' overlaps nothing.
            Dim other = NewPlan(Guid.NewGuid, #2024-03-04 08:00#, #2024-03-04 12:00#)

            ' No cache is refreshed here, so the given plans are checked only against each other.
            Dim result = NewValidator(New StoredData).GetPlanValidationProblems({early, late, inside, around, other})

            Assert.True(result.Overlappings(early.PlanId).IsEndOverlapping)
            Assert.False(result.Overlappings(early.PlanId).IsStartOverlapping)
            Assert.True(result.Overlappings(late.PlanId).IsStartOverlapping)
            Assert.False(result.Overlappings(late.PlanId).IsEndOverlapping)
            Assert.Equal(OverlappingTypes.StartTime Or OverlappingTypes.EndTime, result.Overlappings(inside.PlanId).Overlappings.Single().OverlappingType)
            Assert.False(result.Overlappings.ContainsKey(other.PlanId))
        End Sub

        <Fact>
        Public Async Function GetPlanValidationProblems_FlagsPlansOfAWeekOrMonthOverTheContractHours_StoredPlansIncluded() As Task
            ' The contract limits are 10 hours a week and 100 hours a month.
            Dim anna As New Employment With {.EmploymentUID = Guid.NewGuid, .WeeklyHoursContract = 10, .MonthlyHoursContract = 100}
            Dim data As New StoredData
            data.Employments.Add(anna)
            ' This stored plan runs from 20 March 00:00 to 23 March 18:00, which is 90 hours, and
            ' counts toward March even though it is not passed to the check.
            data.Plans.Add(NewPlan(anna.EmploymentUID, #2024-03-20 00:00#, #2024-03-23 18:00#))
            ' 4 March 2024 is a Monday, so monday and tuesday fall in one week: 6 + 6 = 12 exceeds
            ' the 10 weekly hours, and 90 + 6 + 6 = 102 exceeds the 100 monthly hours.
            Dim monday = NewPlan(anna.EmploymentUID, #2024-03-04 08:00#, #2024-03-04 14:00#)
            Dim tuesday = NewPlan(anna.EmploymentUID, #2024-03-05 08:00#, #2024-03-05 14:00#)
            ' Four hours in April, a month with nothing stored, stays within both limits.
            Dim april = NewPlan(anna.EmploymentUID, #2024-04-02 08:00#, #2024-04-02 12:00#)
            Dim validator = NewValidator(data)

            ' The refresh runs before the synchronous check so that the employment's contract
            ' hours and the stored plan of the interval are available when the check runs.
            Await validator.RefreshPlanValidationCaches({monday, tuesday, april}, #2024-03-04#, #2024-04-02#)
            Dim result = validator.GetPlanValidationProblems({monday, tuesday, april})

            Assert.Equal(ContractViolationTypes.WeeklyHoursExceeded Or ContractViolationTypes.MonthlyHoursExceeded, result.ContractViolations(tuesday.PlanId))
            Assert.Equal(ContractViolationTypes.None, result.ContractViolations(april.PlanId))
        End Function

        <Fact>
        Public Sub GetPlanValidationProblems_ReportsAPlanThatRunsIntoALaterPlanWithoutEnd()
            Dim anna = Guid.NewGuid
            Dim bert = Guid.NewGuid
            ' This plan has a From but no Until.
            Dim annaOpen As New Plan With {.PlanId = Guid.NewGuid, .EmploymentId = anna, .Day = #2024-03-04#, .From = #2024-03-04 10:00#}
            ' annaAround runs from 08 to 12 and so reaches past the 10:00 start of the open plan,
            ' which flags its end.
            Dim annaAround = NewPlan(anna, #2024-03-04 08:00#, #2024-03-04 12:00#)
            Dim bertLate As New Plan With {.PlanId = Guid.NewGuid, .EmploymentId = bert, .Day = #2024-03-04#, .From = #2024-03-04 10:00#}
            ' Both plans here are open; bertEarly at 06:00 is flagged at its end because a later
            ' plan of the same employment starts at 10:00.
            Dim bertEarly As New Plan With {.PlanId = Guid.NewGuid, .EmploymentId = bert, .Day = #2024-03-04#, .From = #2024-03-04 06:00#}

            Dim result = NewValidator(New StoredData).GetPlanValidationProblems({annaOpen, annaAround, bertLate, bertEarly})

            Assert.True(result.Overlappings(annaAround.PlanId).IsEndOverlapping)
            Assert.True(result.Overlappings(bertEarly.PlanId).IsEndOverlapping)
        End Sub

    End Class
End Namespace
