''' <summary>
''' Computes calendar boundaries for a date: the Monday and Sunday of its week and the first and
''' last day of its month, with the week end built on the week start.
''' </summary>
Public Class Utils
    ''' <summary>
    ''' Weeks run Monday to Sunday, and the time of day is dropped, so a Sunday afternoon maps back
    ''' six days to the preceding Monday at midnight.
    ''' </summary>
    Public Shared Function GetFirstDayOfWeek(day As Date) As Date
        Select Case day.DayOfWeek
            Case DayOfWeek.Saturday
                Return day.Date.AddDays(-5)
            Case DayOfWeek.Sunday
                Return day.Date.AddDays(-6)
            Case DayOfWeek.Monday
                Return day.Date
            Case DayOfWeek.Tuesday
                Return day.Date.AddDays(-1)
            Case DayOfWeek.Wednesday
                Return day.Date.AddDays(-2)
            Case DayOfWeek.Thursday
                Return day.Date.AddDays(-3)
            Case DayOfWeek.Friday
                Return day.Date.AddDays(-4)
            Case Else
                Return day
        End Select
    End Function
    ''' <summary>
    ''' Adds six days to the Monday at midnight, which gives the Sunday at midnight.
    ''' </summary>
    Public Shared Function GetLastDayOfWeek(day As Date) As Date
        Return GetFirstDayOfWeek(day).AddDays(6)
    End Function
    Public Shared Function GetFirstDayOfMonth(day As Date) As Date
        Return New Date(day.Year, day.Month, 1)
    End Function
    Public Shared Function GetLastDayOfMonth(day As Date) As Date
        ' Date.DaysInMonth accounts for leap years, so any February date in a leap year gives the
        ' 29th.
        Return New Date(day.Year, day.Month, Date.DaysInMonth(day.Year, day.Month))
    End Function

End Class
