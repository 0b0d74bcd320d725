' Asynchronously loads absence overview DayData for the given business and department ids between
' intervalStart and intervalEnd; callers await the Task to get the list.
Imports System.Threading.Tasks
Imports Models.Analysis.AbsencesOverview

Namespace Analysis.AbsencesOverview
    Public Interface IGetAbsencesOverviewDataCommand

        Function GetDataAsync(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As Task(Of IList(Of DayData))

    End Interface
End Namespace
