' Holds one allocation as plain settable properties: its amount, name and sort order, an optional
' time window, and the activity, department and workplace it belongs to.
Namespace Plans.Commands
Public Class DayTargetAllocation

  Public Property Id As Guid
  Public Property Amount As Integer
  Public Property Name As String
  Public Property SortId As Integer
  ''' <summary>
  ''' Both times are nullable, so either end of the window can be left unset.
  ''' </summary>
  Public Property EndTime As Nullable(Of TimeSpan)
  Public Property StartTime As Nullable(Of TimeSpan)

  Public Property ActivityId As Guid
  Public Property DepartmentId As Guid
  Public Property DepartmentColor As Integer
  Public Property DepartmentName As String
  Public Property DepartmentSortId As Integer
  Public Property WorkplaceId As Guid

End Class
End Namespace
