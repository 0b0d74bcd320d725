Imports System.Collections.ObjectModel
Imports Models.Tasks
Imports Models.TaskManagement
Imports ViewModels.Services

Namespace TaskManagement
    ''' <summary>
    ''' The tasks linked to one meeting, room reservation or event (LoadTasks). SetVisibleTasks shows the
    ''' loaded tasks that pass a filter, ClearTasks shows none; creating, duplicating and editing go
    ''' through the task commands and reload the list, deleting is passed on to the auto-save
    ''' listeners.
    ''' </summary>
    Public Class TaskListViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' Chooses which repository query GetLinkedTasks runs; any value other than Meeting or
        ''' Event reads room reservation tasks.
        ''' </summary>
        Public Enum TaskLinkTyp
            Meeting
            RoomReservation
            [Event]
        End Enum

        ''' <summary>
        ''' Only its TaskRepository is used. DeleteTask stages a delete here, but the save is left
        ''' to the auto-save listeners.
        ''' </summary>
        Private ReadOnly _repository As IFlatTaskUnitOfWork
        Private ReadOnly _createTaskCommand As Tasks.ICreateTaskCommand
        Private ReadOnly _editTaskCommand As Tasks.IEditTaskCommand

        ''' <summary>
        ''' The link kept here and in _linkId lets ReloadTasksAsync repeat the last query after a
        ''' create, duplicate or edit.
        ''' </summary>
        Private _linkTyp As TaskLinkTyp
        Private _linkId As Guid
        ''' <summary>
        ''' Holds the full result of the last load. Tasks is rebuilt from it through _visible, so
        ''' changing the filter needs no new query.
        ''' </summary>
        Private _loadedTasks As IList(Of TaskData) = New List(Of TaskData)
        ''' <summary>
        ''' Shows every task until SetVisibleTasks replaces it; a reload keeps whatever filter was
        ''' set last.
        ''' </summary>
        Private _visible As Func(Of TaskData, Boolean) = Function(t) True

        Public Sub New(repository As IFlatTaskUnitOfWork, services As IServicesFactory, createTaskCommand As Tasks.ICreateTaskCommand, editTaskCommand As Tasks.IEditTaskCommand)
            _repository = repository
            _createTaskCommand = createTaskCommand
            _editTaskCommand = editTaskCommand
            SetServices(services)
        End Sub

        Private _tasks As New ObservableCollection(Of TaskData)
        Public Property Tasks As ObservableCollection(Of TaskData)
            Get
                Return _tasks
            End Get
            Private Set(value As ObservableCollection(Of TaskData))
                ' The selection stays on the same task where the new list still holds it.
                Dim selected = _selectedTask
                ' The old selection is captured before the list is replaced, so the setter can
                ' look it up by TaskUID in the new list. For example, if the selected task X is
                ' hidden and the new list is [A, B], A is selected; an empty list leaves no
                ' selection.
                _tasks = value
                OnPropertyChanged()
                SelectedTask = If(_tasks.FirstOrDefault(Function(t) selected IsNot Nothing AndAlso t.TaskUID = selected.TaskUID), _tasks.FirstOrDefault())
            End Set
        End Property

        Private _selectedTask As TaskData
        Public Property SelectedTask As TaskData
            Get
                Return _selectedTask
            End Get
            Set(value As TaskData)
                ' Skips the notifications when the same object, or one equal under TaskData's
                ' Equals, is set again.
                If Equals(_selectedTask, value) Then Return
                _selectedTask = value
                OnPropertyChanged()
                OnPropertyChanged(NameOf(IsTaskSelected))
            End Set
        End Property

        Public ReadOnly Property IsTaskSelected As Boolean
            Get
                Return _selectedTask IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Loads the tasks of the meeting or room reservation; the last visibility filter stays.
        ''' </summary>
        Public Async Function LoadTasks(linkTyp As TaskLinkTyp, linkId As Guid) As Task
            ' The link is stored before the query, so a failed load still leaves the next reload
            ' pointing at this link.
            _linkTyp = linkTyp
            _linkId = linkId
            Try
                BusyOperations += 1
                ' The query runs off the calling thread. If it throws, _loadedTasks and Tasks keep
                ' their previous contents and the error is reported.
                _loadedTasks = Await Task.Run(Function() GetLinkedTasks(linkTyp, linkId))
                ShowVisibleTasks()
            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorLoadingData)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Private Function GetLinkedTasks(linkTyp As TaskLinkTyp, linkId As Guid) As IList(Of TaskData)
            If linkTyp = TaskLinkTyp.Meeting Then Return _repository.TaskRepository.GetMeetingTasks(linkId)
            If linkTyp = TaskLinkTyp.Event Then Return _repository.TaskRepository.GetEventTasks(linkId)
            Return _repository.TaskRepository.GetRoomReservationTasks(linkId)
        End Function

        Public Sub SetVisibleTasks(visible As Func(Of TaskData, Boolean))
            _visible = visible
            ShowVisibleTasks()
        End Sub

        Public Sub ClearTasks()
            SetVisibleTasks(Function(t) False)
        End Sub

        Private Sub ShowVisibleTasks()
            ' A new collection is built each time so that the Tasks setter runs and restores the
            ' selection.
            Tasks = New ObservableCollection(Of TaskData)(_loadedTasks.Where(_visible))
        End Sub

        Private Function GetCurrentTaskIds() As IEnumerable(Of Guid)
            ' ToList takes a snapshot of the ids of the tasks shown now, after filtering, not of
            ' all loaded tasks.
            Return _tasks.Select(Function(t) t.TaskUID).ToList()
        End Function

        Public Async Function CreateTaskAsync(data As NewTaskData) As Task
            If _createTaskCommand Is Nothing Then Return
            ' The list is reloaded only when the command reports that a task was created.
            If _createTaskCommand.CreateTask(data, GetCurrentTaskIds()) Then Await ReloadTasksAsync()
        End Function

        Public Async Function DuplicateTaskAsync() As Task
            If _createTaskCommand Is Nothing OrElse Not IsTaskSelected Then Return
            ' Falls back to Guid.Empty as the creator when there are no services or no environment
            ' provider.
            Dim creatorId = If(ServicesFactory?.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty)
            Dim newId = Await _createTaskCommand.DuplicateTaskAsync(creatorId, _selectedTask.TaskUID)
            If Not newId.HasValue Then Return
            Await ReloadTasksAsync()
            ' Selects the copy if the filtered list holds it. Otherwise it keeps the selection
            ' that the Tasks setter chose during the reload.
            SelectedTask = If(_tasks.FirstOrDefault(Function(t) t.TaskUID = newId.Value), _selectedTask)
        End Function

        Public Async Function EditSelectedTaskAsync() As Task
            If _editTaskCommand Is Nothing OrElse Not IsTaskSelected Then Return
            If _editTaskCommand.EditTaskNormal(_selectedTask.TaskUID) Then Await ReloadTasksAsync()
        End Function

        Private Function ReloadTasksAsync() As Task
            Return LoadTasks(_linkTyp, _linkId)
        End Function

        ''' <summary>
        ''' Marks the selected task deleted in the repository and takes it off the list; the save
        ''' is passed on to the listeners.
        ''' </summary>
        Public Sub DeleteTask()
            If Not IsTaskSelected Then Return
            Dim task = _selectedTask
            _repository.TaskRepository.Delete(task)
            ' Removes the task by reference, so only this instance leaves the loaded list, while
            ' the others and the filter stay as they are.
            _loadedTasks = _loadedTasks.Where(Function(t) t IsNot task).ToList()
            ShowVisibleTasks()
            ' HasChanges is set before the listeners are told, so they can see that a delete is
            ' pending.
            HasChanges = True
            OnSaveChanges()
        End Sub

    End Class
End Namespace
