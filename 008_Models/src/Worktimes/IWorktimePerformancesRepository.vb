' Performance entries of one worktime, read by timeId and edited with Add, Delete and
' MarkAsChanged.
Namespace Worktimes
Public Interface IWorktimePerformancesRepository

    Sub Add(ByVal effort As WorktimePerformance)

    Sub Delete(ByVal effort As WorktimePerformance)

    Sub MarkAsChanged(ByVal effort As WorktimePerformance)

    Sub ClearChanges()

    Function GetWorktimeEfforts(ByVal timeId As Guid) As IList(Of WorktimePerformance)

End Interface
End Namespace
