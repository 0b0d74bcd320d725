Imports Models.Employees
Imports ViewModels.EnterWorktimes
Imports Xunit

Namespace ViewModelsEnterWorktimes
    Public Class IncorrectWorktimesCalculatorTests
        <Fact>
        Public Sub OpenWorktimeIsFlaggedOnlyWhenItOverlapsItsNeighbour()
            ' A closed morning from 08:00 to 12:00 and an open worktime starting at 13:00, after
            ' the morning has ended, produce no error.
            Dim morning As New Worktime With {.TimeUID = Guid.NewGuid(), .WorkStart = #2031-04-07 08:00#, .WorkEnd = #2031-04-07 12:00#}
            Dim openAfterwards As New Worktime With {.TimeUID = Guid.NewGuid(), .WorkStart = #2031-04-07 13:00#}
            Assert.Empty(New IncorrectWorktimesCalculator().CheckWorktimeErrors({morning, openAfterwards}))

            ' This open worktime starts at 07:00, before the morning's 08:00 start, so it runs
            ' into the morning; only the open worktime's id is reported, not the morning's.
            Dim openBefore As New Worktime With {.TimeUID = Guid.NewGuid(), .WorkStart = #2031-04-07 07:00#}
            Assert.Equal({openBefore.TimeUID}, New IncorrectWorktimesCalculator().CheckWorktimeErrors({morning, openBefore}))
        End Sub
    End Class
End Namespace
