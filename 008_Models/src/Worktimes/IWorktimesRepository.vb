' Worktime access covers adding times, marking them changed, and reading them by id, event,
' business and department, employment, filter or time ids. Breaks come back as Worktime rows.
' CreateWorktimeFromCorrection builds a worktime from a correction request, given a
' correctionWorktimeId.
Imports Models.Worktimes.CorrectionRequests

Namespace Worktimes
Public Interface IWorktimesRepository
#Region "Create"
    Sub Add(ByVal time As Worktime)

#End Region

    Sub MarkAsChanged(ByVal time As Worktime)

#Region "Read"

    Function GetBreaks(ByVal timeIds As IEnumerable(Of Guid)) As IList(Of Worktime)

    Function GetWorktime(ByVal id As Guid) As Worktime

    Function GetEventWorktimes(ByVal eventId As Guid) As IList(Of Worktime)

    Function GetEventWorktimes(ByVal eventIds As IEnumerable(Of Guid), ByVal day As DateTime) As IList(Of Worktime)

    Function GetWorktimes(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal intervalStart As DateTime, ByVal intervalEnd As DateTime, Optional ByVal getDeleted As Boolean = False) As IList(Of Worktime)

    Function GetWorktimes(ByVal employmentIds As IEnumerable(Of Guid), ByVal intervalStart As DateTime, ByVal intervalEnd As DateTime) As IList(Of Worktime)

    Function GetWorktimes(filter As WorktimesFilter) As IList(Of Worktime)

    ''' <summary>
    ''' A call with just one Guid sequence, such as GetWorktimes(ids), binds here, because the other
    ''' overloads need more arguments. Corrections and deleted rows are then off.
    ''' </summary>
    Function GetWorktimes(ByVal timeIds As IEnumerable(Of Guid), Optional ByVal includeCorrections As Boolean = False, Optional ByVal showDeleted As Boolean = False) As IList(Of Worktime)

#End Region

    Function CreateWorktimeFromCorrection(correction As Models.Worktimes.CorrectionRequests.CorrectionRequest, correctionWorktimeId As Guid) As Models.Worktimes.Worktime

    Sub ClearChanges()

End Interface
End Namespace
