' Describes a planned shift for one employment.
Namespace Worktimes
Public Class Plan
    Public Property PlanId As Guid
    Public Property EmploymentId As Guid
    Public Property From As Date?
    Public Property Until As Date?
    Public Property Break As Double
    Public Property Hours As Double
    ''' <summary>
    ''' Recomputed on each read: Hours 8 and Break 0.5 give 7.5.
    ''' </summary>
    Public ReadOnly Property HoursNet As Double
        Get
            Return Hours - Break
        End Get
    End Property
End Class
End Namespace
