' Plain data record tying a plan, an employment and a business to a booking date, with optional
' start and end times.
Namespace DayChange

    Public Class Time
        Public Property PlanUID As Guid
        Public Property EmploymentUID As Guid
        Public Property EmploymentName As String
        Public Property BusinessUID As Guid
        Public Property BookingDate As DateTime
        Public Property StartDate As DateTime?
        Public Property EndDate As DateTime?
    End Class

End Namespace
