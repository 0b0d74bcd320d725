Imports Lorvator.DataModels.HumanResources
Imports Models.Worktimes

Namespace Worktimes
''' <summary>
''' Loads plan rows for a set of plan identifiers and maps them to Plan models. The public GetPlans
''' opens its own read-only context from the factory and passes a filter to the private overload,
''' which projects and materializes the results.
''' </summary>
<RepositoryComponent>
Public Class PlansRepository
    Implements IPlansRepository

#Region "Fields"

    ''' <summary>
    ''' Invoked once per call, so each query gets a fresh context that the Using disposes.
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)

#End Region

#Region "Constructors"

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' planIds is captured in the expression and read when the query runs inside the Using.
    ''' </summary>
    Public Function GetPlans(planIds As IEnumerable(Of Guid)) As IList(Of Plan) _
        Implements IPlansRepository.GetPlans
        Dim plans As IList(Of Plan)
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            ' Each row is tested once, so duplicate ids in planIds do not duplicate plans, and an
            ' empty planIds returns an empty list.
            plans = GetPlans(context, Function(s) planIds.Contains(s.PlanUID))
        End Using
        Return plans
    End Function

    ''' <summary>
    ''' Taking an Expression rather than a Func lets the query provider translate the filter instead
    ''' of filtering in memory.
    ''' </summary>
    Private Function GetPlans(context As Entities, query As Expressions.Expression(Of Func(Of Pläne, Boolean))) _
        As IList(Of Plan)
        ' A missing Pause or Stunden value becomes 0. ToList runs the query before the context is
        ' disposed.
        Return context.PläneSet _
                      .Where(query) _
                      .Select(Function(plan) New Plan() _
                                                 With {.PlanId = plan.PlanUID,
                                                       .EmploymentId = plan.BeschäftigungUID,
                                                       .Break = If(plan.Pause, 0R),
                                                       .From = plan.Von,
                                                       .Hours = If(plan.Stunden, 0R),
                                                       .Until = plan.Bis}).ToList()
    End Function

#End Region

End Class
End Namespace
