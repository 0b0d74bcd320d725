' Carries one sprint's data for display: identity, state, priority, actual and planned dates,
' owning business and department, task counts, symbol, category and group. Two computed properties
' prefer the actual start and end over the planned ones, and a third turns the task counts into a
' whole percentage.
Imports System.Drawing

Namespace TaskManagement
Public Class Sprint
    Public Property SprintUID As Guid
    Public Property Name As String
    Public Property ShortName As String
    Public Property SortId As Integer
    Public Property Color As Integer
    Public Property State As HumanResourcesEnums.SprintStatuswerte
    Public Property Priority As HumanResourcesEnums.SprintPrioritäten
    Public Property StartDate As DateTime?
    Public Property EndDate As DateTime?
    Public Property PlannedStart As DateTime?
    Public Property PlannedEnd As DateTime?
    Public ReadOnly Property CalendarStartDate As DateTime?
        Get
            ' This falls back to PlannedStart when no actual start is set, and returns Nothing if
            ' both are empty.
            If Not Me.StartDate.HasValue Then Return Me.PlannedStart
            Return Me.StartDate
        End Get
    End Property
    Public ReadOnly Property CalendarEndDate As DateTime?
        Get
            If Not Me.EndDate.HasValue Then Return Me.PlannedEnd
            Return Me.EndDate
        End Get
    End Property

    Public Property BusinessUID As Guid
    Public Property BusinessName As String
    Public Property DepartmentUID As Guid
    Public Property DepartmentName As String
    Public Property TotalTasks As Integer
    Public Property CompletedTasks As Integer
    Public ReadOnly Property CompletedTasksPercentage As Integer
        Get
            ' Without this guard, 0/0 would give NaN, and CInt would throw on it.
            If Me.TotalTasks = 0 Then Return 0
            ' Floating division is followed by CInt's banker's rounding, so 1 of 3 gives 33, 2 of
            ' 3 gives 67, and 1 of 8 gives 12.5, which rounds to 12; the result is not clamped, so
            ' more completed tasks than total tasks gives a value over 100.
            Return CInt((Me.CompletedTasks / Me.TotalTasks) * 100)
        End Get
    End Property

    Public Property SymbolUID As Guid?
    Public Property Symbol As Byte()
    Public Property CategoryUID As Guid?
    Public Property CategoryName As String
    Public Property CategoryColor As Integer
    Public Property CategorySortId As Integer

    Public Property GroupUID As Guid?
    Public Property GroupName As String
    Public Sub New()
    End Sub
End Class
End Namespace
