' Holds one day's remaining, completed and working task totals as doubles, with the day's index.
Namespace TaskManagement
Public Class TaskDaySummary
    Public Property Day As Date
    Public Property DayIndex As Integer
    Public Property RemainingTasksValue As Double
    Public Property CompletedTasksValue As Double
    Public Property WorkingTasksValue As Double
End Class
End Namespace
