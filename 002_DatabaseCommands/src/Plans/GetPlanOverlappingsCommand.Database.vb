Imports Lorvator.DataModels.HumanResources

Namespace Plans

  Partial Public Class GetPlanOverlappingsCommand

    ''' <summary>
    ''' The stored plans of the source's employments whose booking day lies in the interval and
    ''' that are not source plans themselves, with the business and department of their workplace.
    ''' </summary>
    Private Function GetMissingPlansFromDatabase(information As PlanListInformation) As List(Of CalculationPlanData)
      Dim employmentIds = information.EmploymentIds.ToList()
      Dim planIds = information.PlanIds.ToList()
      Using context = _contextFactory()
        context.SetAsReadOnly()
        Return (From plan In context.PläneSet
                Join workplace In context.FST_ArbeitsplätzeSet On plan.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                Where employmentIds.Contains(plan.BeschäftigungUID) AndAlso
                      plan.Buchungsdatum >= information.MinDate AndAlso plan.Buchungsdatum <= information.MaxDate AndAlso
                      Not planIds.Contains(plan.PlanUID)
                Select New CalculationPlanData With {
                  .PlanId = plan.PlanUID,
                  .EmploymentId = plan.BeschäftigungUID,
                  .Day = plan.Buchungsdatum,
                  .From = plan.Von,
                  .Until = plan.Bis,
                  .Hours = If(plan.Stunden, 0.0),
                  .Break = If(plan.Pause, 0.0),
                  .ActivityId = plan.TätigkeitUID,
                  .BusinessId = workplace.BetriebUID,
                  .DepartmentId = workplace.AbteilungUID,
                  .WorkplaceId = plan.ArbeitsplatzUID}).ToList()
      End Using
    End Function

  End Class

End Namespace
