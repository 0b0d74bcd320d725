Imports Lorvator.DataModels.HumanResources
Imports Models.Plans.Validation
Imports Repositories.Events
Imports ViewModels.Plans.Validation
Imports Xunit

Namespace DataTests
    ''' <summary>The plan check against an employment's contract hours, read through 012's events unit of work on MariaDB.</summary>
    Public Class PlanContractHoursTests
        <Fact>
        Public Async Function OnlyPlansAboveTheStoredContractHoursAreFlagged() As Task
            Dim person As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = "Kern", .Vorname = "Ida"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = person.MitarbeiterUID}
            ' The contract allows 10 weekly hours, the limit both checks below are judged against.
            Store(person, employment, New ADR_Beschäftigungsvertragsdaten With {.BeschäftigungUID = employment.BeschäftigungUID, .Wochenstunden = 10, .Monatsstunden = 100})
            Try
                Dim events As New EventsUnitOfWork(Contexts.ContextFactory)
                Dim validator As New PlansValidator(New PlansValidationDataSource(events.EmployeeEmployments, events.EmploymentUsabilities, events.Plans, events.PlanValidationRules))
                ' 3 March 2031 is a Monday and the next day is a Tuesday, so both plans fall in
                ' one week; each lasts 6 hours.
                Dim monday = NewPlan(employment.BeschäftigungUID, #2031-03-03 08:00#, #2031-03-03 14:00#)
                Dim tuesday = NewPlan(employment.BeschäftigungUID, #2031-03-04 08:00#, #2031-03-04 14:00#)

                ' The refresh covers exactly the plans and days checked next. Monday alone has 6
                ' of the 10 weekly hours, so no violation is expected.
                Await validator.RefreshPlanValidationCaches({monday}, #2031-03-03#, #2031-03-03#)
                Assert.Equal(ContractViolationTypes.None, validator.GetPlanValidationProblems({monday}).ContractViolations(monday.PlanId))

                Await validator.RefreshPlanValidationCaches({monday, tuesday}, #2031-03-03#, #2031-03-04#)
                ' With Tuesday the week holds 6 + 6 = 12 hours, above the 10, and the flag is
                ' expected on Tuesday, the plan that crosses the limit.
                Assert.Equal(ContractViolationTypes.WeeklyHoursExceeded, validator.GetPlanValidationProblems({monday, tuesday}).ContractViolations(tuesday.PlanId))
            Finally
                ' Rows are removed dependents first: contract data, then employment, then person.
                ' That way no remaining row refers to one already deleted.
                RemoveRows(Function(c) c.ADR_BeschäftigungsvertragsdatenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = person.MitarbeiterUID)
            End Try
        End Function

        Private Shared Function NewPlan(employmentId As Guid, from As Date, until As Date) As Models.Plans.Plan
            ' Hours is the span in hours, so 14:00 minus 08:00 gives 6.0. Day is the start's date
            ' without its time.
            Return New Models.Plans.Plan With {.PlanId = Guid.NewGuid, .EmploymentId = employmentId, .Day = from.Date, .From = from, .Until = until, .Hours = (until - from).TotalHours}
        End Function
    End Class
End Namespace
