Imports HumanResourcesEnums
Imports Models.Worktimes.CorrectionRequests
Imports ViewModels
Imports Xunit

Public Class WorktimeGridViewModelTests

    <Fact>
    Public Sub CorrectionState_IsWrittenToTheRequestAndAnEmptyCellLeavesIt()
        ' The request starts out as KorrekturBeantragt.
        Dim request As New CorrectionRequest With {.State = ZeitenStatusEinsatz.KorrekturBeantragt}
        ' A grid row built on the request; the other two arguments are left empty.
        Dim row = WorktimeGridViewModel.CreateFromCorrectionRequest(request, Nothing, Nothing)

        ' An empty cell leaves the request's state as it was.
        row.CorrectionState = Nothing
        Assert.Equal(ZeitenStatusEinsatz.KorrekturBeantragt, request.State)

        ' A real value is written straight through to the request.
        row.CorrectionState = ZeitenStatusEinsatz.KorrekturInPrüfung
        Assert.Equal(ZeitenStatusEinsatz.KorrekturInPrüfung, request.State)
    End Sub

End Class
