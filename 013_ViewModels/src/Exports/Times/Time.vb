Namespace Exports.Times
    ''' <summary>
    ''' One worktime as the times export writes it: one value per GLExports.Times.TimeFields member.
    ''' </summary>
    Public Class Time
        Public Property ActivityId As Integer?
        Public Property ActivityName As String
        ''' <summary>
        ''' In brackets because Break is a Visual Basic keyword.
        ''' </summary>
        Public Property [Break] As Double
        Public Property BusinessId As Guid?
        Public Property BusinessName As String
        Public Property Day As Date
        Public Property CostCenterId As Integer?
        Public Property CostCenterName As String
        Public Property DepartmentId As Integer?
        Public Property DepartmentName As String
        Public Property EmployeeFirstName As String
        Public Property EmployeeId As Integer
        Public Property EmployeeLastName As String
        Public Property EmployeeNickname As String
        ''' <summary>
        ''' Filled from the rounded hours of the worktime.
        ''' </summary>
        Public Property HoursBrutto As Double
        Public Property StampIn As Date
        ''' <summary>
        ''' Nullable because a worktime can lack an end stamp; the fetcher then writes an empty
        ''' string.
        ''' </summary>
        Public Property StampOut As Date?
        Public Property WorkplaceId As Integer?
        Public Property WorkplaceName As String
        Public Property EmployeeIdDatev As String
        Public Property EmployeeIdOthers As String

        ''' <summary>Hours less the break.</summary>
        Public ReadOnly Property HoursNetto As Double
            Get
                ' For example, 8.5 hours with a 0.5 hour break gives 8.0. There is no clamping, so
                ' a break longer than the hours gives a negative value.
                Return HoursBrutto - [Break]
            End Get
        End Property
    End Class
End Namespace
