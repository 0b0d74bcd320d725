' Describes a task list view model with change notification that holds the available states, an
' observable task collection and the selected task, edits the selected task asynchronously and
' sets a task state by id.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Models.TaskManagement
Imports System.Threading.Tasks
Imports Models.Common

Namespace TaskManagement
    Public Interface ITasksListViewModel
        Inherits INotifyPropertyChanged

        Property States As IEnumerable(Of State)
        Property Tasks As ObservableCollection(Of TaskData)
        Property SelectedTask As TaskData

        Function EditSelectedTaskAsync() As Task

        Sub SetTaskStateId(stateId As Guid)
    End Interface
End Namespace
