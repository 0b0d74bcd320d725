' Holds one plan entry for a day: optional times, hours and break, plus the ids and names of its
' business, department, workplace and activity.
Imports System
Namespace Employees.Search
  ''' <summary>
  ''' Klasse welcher alle Planzeit
  ''' </summary>
  Public Class PlanInfo

    Public Property PlanId As Guid

    Public Property Day As Date

    Public Property From As Date?
    Public Property Until As Date?

    Public Property Hours As Double?
    Public Property Break As Double?
    Public ReadOnly Property HoursNet As Double
      Get
        ' A missing Hours or Break counts as zero, unrounded: Hours 8 with Break Nothing gives
        ' 8.0.
        Return If(Hours, 0.0) - If(Break, 0.0)
      End Get
    End Property

    Public Property BusinessId As Guid
    Public Property BusinessName As String
    Public Property DepartmentId As Guid
    Public Property DepartmentName As String
    Public Property WorkplaceId As Guid
    Public Property WorkplaceName As String
    Public Property ActivityId As Guid
    Public Property ActivityName As String

  End Class
End Namespace
