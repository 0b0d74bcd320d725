' Holds one booked worktime with its activity, workplace, hours and sales, plus its performance
' entries; net hours are derived, and the performance list is kept non-null.
Imports Models.Worktimes

Namespace Worktimes.SalesToPerformances
    Public Class Worktime

        Public Property Id As Guid
        Public Property BusinessId As Guid
        Public Property EmploymentId As Guid
        Public Property ActivityColor As Integer
        Public Property ActivityName As String
        Public Property BookingDay As Date
        Public Property Break As Double
        Public Property HolidayColor As Integer?
        ''' <summary>
        ''' Example: WorkedHours 8.5 with Break 0.5 gives 8.
        ''' </summary>
        Public ReadOnly Property NettoHours As Double
            Get
                Return WorkedHours - [Break]
            End Get
        End Property
        Public Property Sales As Double
        Public Property WorkplaceColor As Integer
        Public Property WorkplaceName As String
        Public Property WorkedHours As Double
        Public Property WorkEnd As Date
        Public Property WorkStart As Date
        Private _performances As IList(Of WorktimePerformance)
        Public Property Performances As IList(Of WorktimePerformance)
            Set(value As IList(Of WorktimePerformance))
                ' A Nothing value is stored as a new empty list, so PerformancesCount can read
                ' Count directly; an equal list is ignored.
                If Not Object.Equals(_performances, value) Then
                    _performances = If(value, New List(Of WorktimePerformance))
                End If
            End Set
            Get
                Return _performances
            End Get
        End Property
        Public ReadOnly Property PerformancesCount As Integer
            Get
                Return _performances.Count
            End Get
        End Property

        Public Sub New()
            ' Sets the backing field through the setter so it starts non-null, because assigning
            ' Nothing while the field is still Nothing passes the equality check and changes
            ' nothing.
            Performances = new List(Of WorktimePerformance)
        End Sub
    End Class
End Namespace
