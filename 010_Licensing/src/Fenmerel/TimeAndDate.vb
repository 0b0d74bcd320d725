' Static helpers for week arithmetic: finding a week's first day under a culture's setting,
' listing weekdays in culture order, getting Monday-to-Sunday week bounds, and computing week
' numbers. The week-number functions move Monday to Wednesday forward to that week's Thursday
' before asking the calendar for a FirstFourDayWeek, Monday-start week, so a week is numbered by
' the year that holds its Thursday. GetGermanCountOfWeeks and DateOfDayOfWeekOfYear build on
' GetGermanWeekOfYear by stepping days or weeks until a target week number appears.
Imports Licensing
Imports System.Globalization
Namespace Global.Fenmerel
Public NotInheritable Class TimeAndDate
    Public Shared Function GetFirstDayOfWeek(someDate As Date) As Date

        Return GetFirstDayOfWeek(someDate, CultureInfo.CurrentCulture)

    End Function
    Public Shared Function GetFirstDayOfWeek(someDate As Date, cultureInfo As CultureInfo) As Date

        Dim firstDay = cultureInfo.DateTimeFormat.FirstDayOfWeek

        ' The time of day is dropped, then the loop steps back at most six days; for example, with
        ' Monday as the culture's first day, a Thursday returns the Monday three days earlier.
        Dim firstDayInWeek = someDate.Date
        While firstDayInWeek.DayOfWeek <> firstDay
            firstDayInWeek = firstDayInWeek.AddDays(-1)
        End While

        Return firstDayInWeek

    End Function


    Public Shared Function getListOfDayOfWeek() As List(Of DayOfWeek)

        Return getListOfDayOfWeek(CultureInfo.CurrentCulture)

    End Function
    Public Shared Function getListOfDayOfWeek(cultureInfo As CultureInfo) As List(Of DayOfWeek)

        ' The fixed date only seeds the loop. Seven consecutive days from the culture's first
        ' weekday cover each weekday exactly once, in culture order.
        Dim day = GetFirstDayOfWeek(#1/1/2015#, cultureInfo)

        Dim DayCollection As New List(Of DayOfWeek)
        Do While DayCollection.Count < 7

            DayCollection.Add(day.DayOfWeek)
            day = day.AddDays(1)

        Loop
        Return DayCollection

    End Function


    Public Shared Function GetWeekOfYearStart([Date] As Date) As Date

        ' The default Date value is passed back unchanged, as an empty value rather than a real
        ' week.
        If [Date] = #12:00:00 AM# Then
            Return #12:00:00 AM#
        End If

        ' The time of day is kept. For example, a Sunday goes back six days to its Monday.
        Select Case [Date].DayOfWeek
            Case DayOfWeek.Monday
                Return [Date]

            Case DayOfWeek.Tuesday
                Return [Date].AddDays(-1)

            Case DayOfWeek.Wednesday
                Return [Date].AddDays(-2)

            Case DayOfWeek.Thursday
                Return [Date].AddDays(-3)

            Case DayOfWeek.Friday
                Return [Date].AddDays(-4)

            Case DayOfWeek.Saturday
                Return [Date].AddDays(-5)

            Case DayOfWeek.Sunday
                Return [Date].AddDays(-6)

        End Select

        Return [Date]

    End Function
    Public Shared Function GetWeekOfYearEnd([Date] As Date) As Date

        If [Date] = #12:00:00 AM# Then
            Return #12:00:00 AM#
        End If

        Return GetWeekOfYearStart([Date]).AddDays(6)

    End Function


    Public Shared Function GetGermanWeekOfYear([Date] As Date) As Integer

        Dim WeekDay As System.DayOfWeek = CultureInfo.InvariantCulture.Calendar().GetDayOfWeek([Date])
        Dim ThursdayOfWeek As Date = [Date]

        ' Adding three days to Monday through Wednesday lands on the same week's Thursday. For
        ' example, a year-end Monday whose Thursday falls in January gets week 1 of the new year.
        If WeekDay >= DayOfWeek.Monday AndAlso WeekDay <= DayOfWeek.Wednesday Then
            ThursdayOfWeek = ThursdayOfWeek.AddDays(3)
        End If

        Return CultureInfo.InvariantCulture.Calendar().GetWeekOfYear(ThursdayOfWeek, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)

    End Function
    Public Shared Function GetGermanCountOfWeeks(year As Integer) As Integer

        ' January 10 of the next year is in week 1 or 2. Stepping back one day at a time, the
        ' first number above 50 comes from the last week of the given year, which is 52 or 53.
        Dim NextYear As Date = New Date(year + 1, 1, 10)

        Dim WeekOfNextYear As Integer = GetGermanWeekOfYear(NextYear)

        Do
            If WeekOfNextYear > 50 Then
                Return WeekOfNextYear
            End If

            NextYear = NextYear.AddDays(-1)
            WeekOfNextYear = GetGermanWeekOfYear(NextYear)
        Loop

    End Function


    Public Shared Function GetISO8601WeekOfYear([date] As Date) As Integer

        Return GetISO8601WeekOfYear([date], CultureInfo.CurrentCulture)

    End Function
    ''' <summary>
    ''' The culture supplies only the calendar, not the week rule.
    ''' </summary>
    Public Shared Function GetISO8601WeekOfYear([date] As Date, cultureInfo As CultureInfo) As Integer

        Dim WeekDay As System.DayOfWeek = System.Globalization.CultureInfo.InvariantCulture.Calendar().GetDayOfWeek([date])
        Dim ThursdayOfWeek As Date = [date]

        If WeekDay >= DayOfWeek.Monday AndAlso WeekDay <= DayOfWeek.Wednesday Then
            ThursdayOfWeek = ThursdayOfWeek.AddDays(3)
        End If

        ' This uses the ISO week rule and first weekday (FirstFourDayWeek with Monday), whatever
        ' the culture's own settings are.
        Return cultureInfo.Calendar.GetWeekOfYear(ThursdayOfWeek, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)

    End Function

    Public Shared Function DateOfDayOfWeekOfYear(WeekNum As Integer, Year As Integer, DayOfWeek As DayOfWeek) As Date

        Dim TempDate As Date = New Date(Year, 1, 1)

        Dim CurrentWeek As Integer = GetGermanWeekOfYear(TempDate)

        ' If January 1 is in week 1, that week's Monday is on or before it, so the search walks
        ' back. Otherwise January 1 belongs to the previous year's last week, and the next Monday
        ' starts week 1.
        Dim direction As Integer = If(CurrentWeek = 1, -1, 1)

        'goto Monday
        Do While TempDate.DayOfWeek <> System.DayOfWeek.Monday
            TempDate = TempDate.AddDays(direction)
        Loop

        'goto First Week
        CurrentWeek = GetGermanWeekOfYear(TempDate)
        Do While CurrentWeek <> WeekNum
            TempDate = TempDate.AddDays(7)
            CurrentWeek = GetGermanWeekOfYear(TempDate)

            ' A week number the year never reaches throws once the stepping passes into the next
            ' year.
            If TempDate.Year > Year Then
                Throw New ArgumentOutOfRangeException()
            End If

        Loop

        'goto Day of Week
        Do While TempDate.DayOfWeek <> DayOfWeek
            TempDate = TempDate.AddDays(1)
        Loop

        ' Sunday is six days after Monday, so the result always stays inside the requested week.
        Return TempDate

    End Function

End Class
End Namespace
