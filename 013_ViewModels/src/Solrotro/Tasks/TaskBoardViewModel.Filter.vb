Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Solrotro.Tasks
Imports Models.Tasks
Imports Models.TaskManagement
Imports Employment = Models.Feeds.Employment

Namespace Solrotro.Tasks
    Partial Public Class TaskBoardViewModel

        ''' <summary>
        ''' Offers the folders, contexts, editors, types, markers and priorities of the loaded
        ''' tasks as the board's filter choices; from then on the filter applies.
        ''' </summary>
        Private Async Function LoadTaskFilterAsync(tasks As IEnumerable(Of BoardTask)) As Task
            Dim filter = Await Task.Run(Function() GetTaskFilter(tasks))
            Folders = New SelectableCollection(Of TaskFolder)(filter.Editors)
            Contexts = New SelectableCollection(Of TaskContext)(filter.Contexts)
            Editors = New SelectableCollection(Of Employment)(filter.People)
            Types = New SelectableCollection(Of Models.Common.Type)(filter.Types)
            Marker = New SelectableCollection(Of NameValuePair(Of TaskMarkierungen))(filter.Marker)
            Priorities = New SelectableCollection(Of NameValuePair(Of TaskPrioritäten))(filter.Priorities)
            _filterAvailable = True
        End Function

        ''' <summary>
        ''' Creates the task through the program's create command and, when one was created, loads
        ''' the board's tasks again.
        ''' </summary>
        Private Async Function CreateTaskAsync(data As NewTaskData) As Task
            Dim command = _commands?.GetCreateTaskCommand()
            If command Is Nothing Then Return
            Dim currentTasks = Me.Tasks.UnfilteredTasks.Select(Function(t) t.TaskUID).ToList()
            If Await Task.Run(Function() command.CreateTask(data, currentTasks)) Then
                Await Me.Tasks.ReloadTasksAsync(True)
            End If
        End Function

    End Class
End Namespace
