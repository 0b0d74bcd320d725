' Declares fetching one plan by id, or many plans through an IQuery.
Imports Models.Repositories

Namespace Employees
Public Interface IPlansRepository
    Function GetPlan(ByVal id As Guid) As Plan
    Function GetPlans(ByVal query As Repositories.IQuery(Of Plan)) As IEnumerable(Of Plan)
End Interface
End Namespace
