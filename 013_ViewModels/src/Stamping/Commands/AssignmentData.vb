' Holds the identifier and display name of an activity, business, department, workplace and
' optional event, with no behaviour of its own.
Namespace Stamping.Commands
Public Class AssignmentData
    Public Property ActivityUID As Guid
    Public Property ActivityName As String
    Public Property BusinessUID As Guid
    Public Property BusinessName As String
    Public Property DepartmentUID As Guid
    Public Property DepartmentName As String
    ''' <summary>
    ''' Only this identifier is nullable, so an assignment can have no event.
    ''' </summary>
    Public Property EventUID As Guid?
    Public Property EventName As String
    Public Property WorkplaceUID As Guid
    Public Property WorkplaceName As String
End Class
End Namespace
