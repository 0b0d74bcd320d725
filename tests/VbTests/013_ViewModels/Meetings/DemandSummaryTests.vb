Imports Models.Plans
Imports ViewModels.EventManagement.Demands
Imports Xunit

Public Class DemandSummaryTests

    <Fact>
    Public Sub PlanSummariesCache_CountsPlansPerDepartmentAndSetsTheGuestQuote()
        Dim kitchen = Guid.NewGuid(), service = Guid.NewGuid(), cook = Guid.NewGuid(), waiter = Guid.NewGuid()
        Dim anna = Guid.NewGuid()
        ' Kitchen gets three plans, two for anna and one with an empty employment. Service gets
        ' one plan.
        Dim cache As New PlanSummariesCache()
        cache.AddPlan(New Plan With {.DepartmentId = kitchen, .ActivityId = cook, .EmploymentId = anna, .Hours = 8, .Break = 0.5})
        cache.AddPlan(New Plan With {.DepartmentId = kitchen, .ActivityId = cook, .EmploymentId = anna, .Hours = 4})
        cache.AddPlan(New Plan With {.DepartmentId = kitchen, .ActivityId = cook, .EmploymentId = Guid.Empty, .Hours = 2})
        cache.AddPlan(New Plan With {.DepartmentId = service, .ActivityId = waiter, .EmploymentId = Guid.NewGuid(), .Hours = 6})
        ' The minimum of 120 persons is divided by each department's plan count: 120 / 3 gives "1
        ' : 40" and 120 / 1 gives "1 : 120".
        cache.SetEventInformationInSummaries(New Models.Events.Event With {.MinimumNumberOfPersons = 120})

        Assert.Equal({3, 1}, cache.Quotes.Select(Function(q) q.PlanCount))
        Assert.Equal({"1 : 40", "1 : 120"}, cache.Quotes.Select(Function(q) q.Quote))
        Dim cooking = cache.DepartmentActivities.Single(Function(a) a.ActivityId = cook)
        Assert.Equal(3, cooking.Plans)
        ' The hours are 8 - 0.5 + 4 + 2 = 13.5, so the break is subtracted.
        Assert.Equal(13.5, cooking.PlannedHours)
        ' Only one employment is counted, because anna appears twice and Guid.Empty is not
        ' counted.
        Assert.Equal(1, cooking.EmploymentIds.Count)
    End Sub

End Class
