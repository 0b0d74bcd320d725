Imports Licensing
Imports Xunit

Namespace LicensingTests
    Public Class TimeTests
        <Fact>
        Public Sub TimesOfDayParseCompareAndLandOnADate()
            Dim früh As TimeOfDay = Nothing
            Assert.True(TimeOfDay.TryParse("07:15", früh))
            Assert.Equal("07:15", früh.ToString)
            ' Both the day part and the seconds of 1.18:05:59 are dropped: only 18:05 remains.
            Dim spät As TimeOfDay = TimeOfDay.ToTimeOfDay(New TimeSpan(1, 18, 5, 59))
            Assert.Equal("18:05", spät.ToString)

            Assert.True(früh < spät)
            Assert.False(früh > spät)
            ' Against Nothing the < comparison is false.
            Assert.False(früh < Nothing)
            Assert.Equal(-1, früh.CompareTo(spät))
            ' Compared with a string object rather than a TimeOfDay, CompareTo gives 1.
            Assert.Equal(1, früh.CompareTo(CObj("07:15")))
            ' Seconds are ignored: 07:15:30 on any date equals 07:15.
            Assert.True(früh = TimeOfDay.ToTimeOfDay(New Date(2026, 5, 4, 7, 15, 30)))
            ' ToDate keeps the day of the given date and replaces its time.
            Assert.Equal(New Date(2026, 5, 4, 18, 5, 0), spät.ToDate(New Date(2026, 5, 4, 23, 59, 0)))
            Assert.Null(TimeOfDay.ToDate(Nothing, Date.Today))
            Assert.Equal(New TimeSpan(7, 15, 0), früh.ToTimeSpan)

            Assert.False(TimeOfDay.TryParse("kein Wert", früh))
            ' A failed TryParse sets the variable to Nothing.
            Assert.Null(früh)
        End Sub

        <Fact>
        Public Sub DayTimeCountsSecondsAndFallsBackToTheSystemClock()
            ' 1 * 3600 + 2 * 60 + 3 = 3723 seconds, first argument minus second, so the reversed
            ' order on the next line is negative.
            Assert.Equal(3723, DayTime.SecondsDifference(New Date(2026, 1, 1, 1, 2, 3), New Date(2026, 1, 1)))
            Assert.Equal(-16, DayTime.SecondsDifference(New Date(2026, 1, 1), New Date(2026, 1, 1, 0, 0, 16)))
            ' One day and three seconds: 86400 + 3 = 86403.
            Assert.Equal(86403, DayTime.SecondsDifference(New Date(2026, 1, 2, 0, 0, 3), New Date(2026, 1, 1)))

            ' The time servers are this machine, which runs none: the system clock answers.
            Dim before As Date = Date.UtcNow
            Dim time As Date = DayTime.GetTime()
            Assert.InRange(time, before, Date.UtcNow)

            DayTime.LastSysTime = Date.UtcNow.AddSeconds(-16)
            ' A LastSysTime 16 seconds behind the current UTC time counts as an incorrect clock;
            ' an equal one does not.
            Assert.True(DayTime.WindowsClockIncorrect())
            DayTime.LastSysTime = Date.UtcNow
            Assert.False(DayTime.WindowsClockIncorrect())
        End Sub
    End Class
End Namespace
