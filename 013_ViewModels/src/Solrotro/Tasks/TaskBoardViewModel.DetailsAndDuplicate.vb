' Loads detail, summary and linked-post data for the selected board task, refreshes the board, and
' duplicates tasks. The selection-dependent methods read `_selectedTask`, fetch from the
' repository on a pool thread through `Task.Factory.StartNew`, and hand the results to
' `DetailTask`, the task view model or the posts loader. Duplication has two paths.
' `DuplicateTaskAsync` builds a `NewTaskData`, passes it to `CreateTaskAsync` and raises
' `RefreshTasks`. `DublicateTaskCompleteAsync` runs the duplicate command, then adds and selects
' the returned task. `_isRefreshingTasks` is true only while `RefreshTasks` handlers run.
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.Enums
Imports Models.Posts
Imports Models.Tasks
Imports Models.TaskManagement
Imports Models.Solrotro.Tasks
Imports ViewModels.TaskManagement

Namespace Solrotro.Tasks
    Partial Public Class TaskBoardViewModel
        Inherits AutoSaveViewModelBase

        ''' <summary>
        ''' As an `Async Sub`, this cannot be awaited, and its exceptions never reach the caller.
        ''' </summary>
        Public Async Sub TrySetTaskSummaries(tasks As IEnumerable(Of BoardTask))
            Await Summaries?.LoadSummariesAsync(tasks)
        End Sub

        ''' <summary>
        ''' Uses the unfiltered list, so summaries also cover tasks hidden by the current filter.
        ''' </summary>
        Public Async Sub TrySetTaskSummaries()
            Await Summaries?.LoadSummariesAsync(Tasks.UnfilteredTasks)
        End Sub

        Private Async Sub TrySetDetailTask()
            ' With no selection, the lookup is made with `Guid.Empty`.
            Dim selectedId = If(_selectedTask?.TaskUID, Guid.Empty)
            DetailTask = Await Task.Factory.StartNew(Function() _repository?.Tasks.GetTask(selectedId))
        End Sub

        Private Async Sub TrySetTaskDetail()
            ' Passes whatever `_detailTask` currently holds; this method does not reload it.
            If IsTaskSelected AndAlso _selectedTask.TaskUID <> Guid.Empty Then
                Await _taskViewModel.SetTask(_detailTask)
            End If
        End Sub

        Private Async Sub TryLoadLinkedPosts()
            Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
            ' Posts load only when a stored task is selected and the user's employment id is
            ' known; otherwise the post list is left as it is.
            If IsTaskSelected AndAlso _selectedTask.TaskUID <> Guid.Empty AndAlso employmentId.HasValue Then
                Await Posts.LoadPostsAsync(PostLinkType.Task, _selectedTask.TaskUID, employmentId.Value)
            End If

        End Sub

        ''' <summary>
        ''' When `reorganize` is true, the task list is fully reloaded before the refresh event is
        ''' raised.
        ''' </summary>
        Public Async Sub OnUpdateTasks(Optional reorganize As Boolean = False)
            If reorganize Then
                Await Tasks.ReloadTasksAsync(True)
            End If
            _isRefreshingTasks = True
            RaiseEvent RefreshTasks(Me)
            _isRefreshingTasks = False
        End Sub

        ''' <summary>
        ''' Creates a copy of the selected task and himself.
        ''' </summary>
        ''' <param name="info">New task information.</param>
        Public Async Function DuplicateTaskAsync(Optional info As NewTaskInfo = Nothing, Optional currentTaskAsParent As Boolean = False) As Task
            ' Does nothing when duplication is not allowed.
            If CanDuplicateTask Then
                Dim user = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

                Dim copy As NewTaskData

                ' With no selection, or a selection whose id is empty, a fresh blank task is built
                ' instead of a copy.
                If _selectedTask Is Nothing OrElse If(_selectedTask?.TaskUID, Guid.Empty) = Guid.Empty Then
                    Dim state = _selectedTask?.TaskUID = Guid.Empty

                    Dim stateUID = If(state OrElse _selectedTask.GroupUID Is Nothing, Nothing, _selectedTask.GroupUID)

                    ' The new task always gets a new id and kind `Task`. The creator falls back to
                    ' `Guid.Empty` when the employment id is unknown, while `EditorUID` keeps the
                    ' nullable value.
                    copy = New NewTaskData() With {
                                .TaskOrFeedUID = Guid.NewGuid(),
                                .CreatorEmploymentUID = If(user, Guid.Empty),
                                .SprintUID = If(info Is Nothing, Nothing, info.SprintUID),
                                .CustomerProjectUID = If(info Is Nothing, Nothing, info.CustomerProjectUID),
                                .Kind = TaskArten.Task,
                                .StateUID = stateUID,
                                .EditorUID = user
                            }

                    ' Without `info`, project, sprint and team come from the `_newTaskData`
                    ' defaults, replacing the `Nothing` values set above.
                    If info Is Nothing Then
                        copy.CustomerProjectUID = _newTaskData.CustomerProjectUID
                        copy.SprintUID = _newTaskData.SprintUID
                        copy.TeamUID = _newTaskData.TeamUID
                    End If
                Else
                    ' The stored task is re-read so the copy starts from repository data rather
                    ' than the board item.
                    Dim sourceData = Await Task.Factory.StartNew(Function() _repository?.Tasks.GetTask(_selectedTask.TaskUID))
                    copy = New NewTaskData(sourceData, If(user, Guid.Empty))

                    If currentTaskAsParent Then
                        copy.ParentTaskOrAnsweredFeedUID = _selectedTask.TaskUID
                    End If
                End If

                ' The refresh is raised only after creation has finished.
                Await CreateTaskAsync(copy)
                _isRefreshingTasks = True
                RaiseEvent RefreshTasks(Me)
                _isRefreshingTasks = False
            End If
        End Function

        ''' <summary>
        ''' Completes to dublicate a task.
        ''' </summary>
        ''' <returns>Task.</returns>
        Public Async Function DublicateTaskCompleteAsync() As Task
            Try
                ' The `Finally` block undoes both the busy count and the local edit on every exit,
                ' including `Exit Try` and exceptions.
                BusyOperations += 1
                Me.Tasks.BeginLocalEdit()

                ' Dummy tasks are never duplicated.
                If _selectedTask IsNot Nothing AndAlso Not _selectedTask.IsDummy Then
                    Dim dublicateTaskCommand = _commands?.GetDublicateTaskCommand()
                    Dim employee = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

                    If dublicateTaskCommand Is Nothing OrElse Not employee.HasValue Then
                        Exit Try
                    End If

                    ' The command returns the new task's id, and the board repository then loads
                    ' that task.
                    Dim dublicatedTask = Await Task.Factory.StartNew(Function() _repository.TaskBoardRepository.GetTask(dublicateTaskCommand.DuplicateTask(employee.Value, _selectedTask.TaskUID)))

                    If dublicatedTask Is Nothing Then
                        Exit Try
                    End If
                    Tasks.Add(dublicatedTask)

                    SelectedTask = dublicatedTask
                    FocusSelectedTask()

                End If
            Catch ex As Exception
                ' Failures are reported with a localized message and not rethrown.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorDuplicatingTask, ex, "DublicateTaskCompleteAsync")
            Finally
                BusyOperations -= 1
                Tasks.EndLocalEdit()
            End Try
        End Function
    End Class
End Namespace
