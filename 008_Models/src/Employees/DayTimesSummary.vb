' Holds one employment's hour totals for a single day, with Year, Month, Week and DayOfMonth all
' computed from Day on each read so they cannot drift from it.
Imports System.Globalization

Namespace Employees
Public Class DayTimesSummary
    Public Property EmploymentId As Guid

    Public Property Day As Date

    Public ReadOnly Property Year As Integer
        Get
            Return Day.Year
        End Get
    End Property

    Public ReadOnly Property Month As Integer
        Get
            Return Day.Month
        End Get
    End Property

    ''' <summary>
    ''' Uses the current culture's calendar with weeks starting Monday, where week one is the first
    ''' with at least four days in the year; early-January days can get the previous year's last
    ''' week number, so Week and Year may not pair up.
    ''' </summary>
    Public ReadOnly Property Week As Integer
        Get
            Return New CultureInfo(CultureInfo.CurrentCulture.Name).Calendar.GetWeekOfYear(Day, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
        End Get
    End Property

    Public ReadOnly Property DayOfMonth As Integer
        Get
            Return Day.Day
        End Get
    End Property

    Public Property AbsenceHours As Double

    Public Property RequiredHours As Double

    Public Property WorkedHours As Double

    Public Property CompensationHours As Double

    Public Property DifferenceHours As Double

    Public Property BalanceHours As Double

    Public Property WorktimeIds As IEnumerable(Of Guid)

    ''' <summary>
    ''' A null WorktimeIds gives 0 instead of throwing; otherwise Count is recomputed on every read,
    ''' walking the sequence when it is not a collection.
    ''' </summary>
    Public ReadOnly Property WorktimesCount As Integer
        Get
            Dim times = WorktimeIds
            If times Is Nothing Then
                Return 0
            Else
                Return times.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' The date format follows the current culture.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return $"{Day.ToShortDateString()}"
    End Function

End Class
End Namespace
