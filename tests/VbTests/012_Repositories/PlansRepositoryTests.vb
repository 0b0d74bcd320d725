Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>Plans held by the repository before they are saved: no database is opened.</summary>
    Public Class PlansRepositoryTests
        Private Shared Function NoDatabase() As Entities
            Throw New InvalidOperationException("no database here")
        End Function

        <Fact>
        Public Sub AnAddedPlanIsFoundLocallyOnceAndADeleteOnlyDropsIt()
            Dim plans As New Repositories.Plans.PlansRepository(AddressOf NoDatabase)
            Dim plan As New Models.Plans.Plan With {.PlanId = Guid.NewGuid(), .Day = #2031-03-04#}
            plans.Add(plan)
            ' Marking an added plan changed keeps it in one set only.
            plans.MarkAsChanged(plan)

            Assert.Same(plan, plans.GetPlan(plan.PlanId))
            Assert.Same(plan, plans.GetLocalPlans(Function(p) p.Day = #2031-03-04#).Single())

            plans.Delete(plan)
            Assert.Empty(plans.GetLocalPlans(Function(p) True))
        End Sub
    End Class
End Namespace
