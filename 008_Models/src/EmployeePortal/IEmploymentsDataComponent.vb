' Exposes the portal employments repository as a data component property.
Imports Models.DCS

Namespace EmployeePortal
Public Interface IEmploymentsDataComponent
    ReadOnly Property Portal_Employments() As IEmploymentsRepository
End Interface
End Namespace
