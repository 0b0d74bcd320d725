' Exposes the Employees namespace's employments repository as a data component property.
Imports System.Linq.Expressions
Imports Models.DCS
Namespace Employees
Public Interface IEmploymentsDataComponent
    ReadOnly Property Employees_Employments() As IEmploymentsRepository
End Interface
End Namespace
