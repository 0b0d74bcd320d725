Imports Repositories.WorktimesStamping
Imports Xunit

Namespace RepositoriesTests
    ''' <summary>The hours rule that stamped times rest on; no database is asked.</summary>
    Public Class StampingRulesTests
        ''' <summary>
        ''' The context factory returns Nothing, so this instance can only serve calls that never
        ''' open a context, such as CalculateHours.
        ''' </summary>
        Private ReadOnly _stamping As New WorktimesStampingRepository(Function() Nothing)

        <Fact>
        Public Sub HoursRunOverMidnightRoundHalfUpAndNeedBothEnds()
            ' The end lies before the start on the same date, so it counts as the next morning:
            ' 22:00 to 06:00 gives 8 hours.
            Assert.Equal(8.0, _stamping.CalculateHours(#2031-01-01 22:00:00#, #2031-01-01 06:00:00#))
            ' Seven minutes is 0.1166… hours, which comes back rounded to 0.12.
            Assert.Equal(0.12, _stamping.CalculateHours(#2031-01-01 08:00:00#, #2031-01-01 08:07:00#))
            ' A missing end gives zero hours instead of failing.
            Assert.Equal(0.0, _stamping.CalculateHours(#2031-01-01 08:00:00#, Nothing))
        End Sub
    End Class
End Namespace
