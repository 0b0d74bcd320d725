Imports HumanResourcesEnums
Imports Models.TaskManagement
Imports Xunit

Namespace DataTests
    ''' <summary>A task's history entries in TaskHistoriesViewModel, on MariaDB.</summary>
    Public Class TaskHistoriesTests
        ''' <summary>The history data component that the program hands in.</summary>
        Private Class HistoryComponent
            Implements ITaskHistoryEntriesDataComponent
            ''' <summary>
            ''' Each HistoryComponent opens its own HistoryEntriesRepository over the context
            ''' factory. A second component therefore reads entries back from the database rather
            ''' than from the writer's tracked objects.
            ''' </summary>
            Public ReadOnly Property TaskHistoryEntries As ITaskHistoryEntriesRepository = New Repositories.TaskManagement.HistoryEntriesRepository(Contexts.ContextFactory) Implements ITaskHistoryEntriesDataComponent.TaskHistoryEntries
        End Class

        ''' <summary>
        ''' Stores one Erstellt entry for a new task id. The view model built on the component must
        ''' start with no entries, keep the list it is given and raise PropertyChanged for Entries
        ''' exactly once.
        ''' </summary>
        <Fact>
        Public Sub TaskHistoriesViewModelKeepsTheEntriesItIsGivenAndNotifies()
            Dim taskId = Guid.NewGuid()
            Dim component As New HistoryComponent()
            component.TaskHistoryEntries.Add(New TaskHistoryEntry With {.HistoryEntryUID = Guid.NewGuid(), .TaskUID = taskId, .Action = TaskHistorieAktionen.Erstellt, .Time = Date.Now})
            ' SaveChanges is reached by casting the repository to Models.IRepository.
            CType(component.TaskHistoryEntries, Models.IRepository).SaveChanges()
            Try
                Dim viewModel As New ViewModels.Tasks.TaskHistoriesViewModel(component)
                ' Building the view model does not read the stored entry; Entries is empty until
                ' it is set.
                Assert.Empty(viewModel.Entries)
                Dim notified As New List(Of String)
                AddHandler viewModel.PropertyChanged, Sub(sender, e) notified.Add(e.PropertyName)
                ' Entries are read through a fresh component and assigned in one step. This is the
                ' only change, so the notified list must hold "Entries" alone.
                viewModel.Entries = New Models.Common.Collections.ObservableCollection(Of TaskHistoryEntry)(New HistoryComponent().TaskHistoryEntries.GetEntries(taskId))
                Assert.Equal(TaskHistorieAktionen.Erstellt, viewModel.Entries.Single().Action)
                Assert.Equal({"Entries"}, notified)
            Finally
                ' History rows are matched on LinkUID with the task id.
                RemoveRows(Function(c) c.HistorieneinträgeSet, Function(x) x.LinkUID = taskId)
            End Try
        End Sub
    End Class
End Namespace
