' Declares a search for employments by plan id that returns a list of result rows.
Imports Models.Repositories

Namespace Employees.Search

Public Interface ISearchEmploymentRepository

    Function SearchByPlan(planId As Guid) As IList(Of EmploymentSearchByPlanResult)

End Interface

End Namespace
