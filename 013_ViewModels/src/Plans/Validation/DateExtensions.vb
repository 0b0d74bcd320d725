Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace Plans.Validation
''' <summary>
''' The week and month bounds the plan check reads from a day: weeks start on Monday, week 1 is
''' the first week with four days in the new year.
''' </summary>
Public Module DateExtensions
    <Extension>
    Public Function GetCalendarWeek(day As Date) As Integer
        Return CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(day, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)
    End Function

    <Extension>
    Public Function GetFirstDayOfWeek(day As Date) As Date
        Return day.Date.AddDays(-((CInt(day.DayOfWeek) + 6) Mod 7))
    End Function

    <Extension>
    Public Function GetLastDayOfWeek(day As Date) As Date
        Return day.GetFirstDayOfWeek().AddDays(6)
    End Function

    <Extension>
    Public Function GetLastDayOfMonth(day As Date) As Date
        Return New Date(day.Year, day.Month, Date.DaysInMonth(day.Year, day.Month))
    End Function
End Module
End Namespace
