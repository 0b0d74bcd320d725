' Declares resolving a plan's Employment asynchronously, either from the plan's Guid or from a
' Plan object; both overloads return a Task.
Imports Models.Employees
Imports Models.Plans
Imports System.Threading.Tasks

Namespace Plans.Commands
Public Interface ISearchPlanEmploymentCommand

    Function GetEmploymentAsync(planId As Guid) As Task(Of Employment)
    Function GetEmploymentAsync(plan As Models.Plans.Plan) As Task(Of Employment)

End Interface
End Namespace
