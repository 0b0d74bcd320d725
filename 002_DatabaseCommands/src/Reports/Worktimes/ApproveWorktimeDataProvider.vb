' Supplies the one worktime record that an approval report needs, read by id through the worktimes
' repository.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Worktimes
Imports ViewModels.Reports
Imports ViewModels.Reports.Worktimes

Namespace Reports.Worktimes
Public Class ApproveWorktimeDataProvider
    Implements IReportDataProvider(Of IApproveWorktimeFilterResolver, Worktime)

    Private _repository As Repositories.Worktimes.WorktimesRepository

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _repository = New Repositories.Worktimes.WorktimesRepository(contextFactory)
    End Sub

    Public Function GetData(filter As IApproveWorktimeFilterResolver) As IEnumerable(Of Worktime) Implements IReportDataProvider(Of IApproveWorktimeFilterResolver, Worktime).GetData
        ' Unlike the other report providers, a missing filter or a filter whose WorktimeId is
        ' empty throws ArgumentNullException naming filter instead of returning an empty sequence.
        If filter Is Nothing OrElse Not filter.WorktimeId.HasValue Then Throw New ArgumentNullException(NameOf(filter))
        Return {_repository.GetWorktime(filter.WorktimeId.Value)}
    End Function
End Class
End Namespace
