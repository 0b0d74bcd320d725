' Loads one task into the edit view model and then its related details. LoadTaskAsync fills the
' state and type lists, the task and its display names, using a localized "not assigned" text for
' empty links. It queues IDs that arrive while IsBusy is set and loads them in turn. Once the
' queue is empty it starts TryLoadTaskDetails, which loads the repeat, tags, actions, history,
' notes, reminder and feeds and writes a read mark. Both phases raise BusyOperations while they
' run and lower it when they end, and LoadNewTaskAsync sets the new-task flags that ShowFeeds
' reads.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Common
Imports System.Linq.Expressions
Imports System.Runtime.Remoting.Contexts
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Enums
Imports Models.Feeds
Imports Models.TaskManagement
Imports Models.Ticketing
Imports Models.TimeManagement
Imports NodaTime
Imports ViewModels.ProgramWorkflow
Imports ViewModels.TaskManagement.Filters

Namespace TaskManagement
    Partial Public Class EditTaskViewModel
        Inherits ViewModelBase
        Implements IDisposable

        Public Async Function ShowFeeds() As System.Threading.Tasks.Task

            If _feedsCounts IsNot Nothing Then

                ' A new task is saved first, so its feeds belong to a stored task.
                If _isNewTask Then
                    Await SaveAsync()
                End If

                ' _isNewTask is read again after the save; while it is still set, feeds open only
                ' once TaskHasUnsavedChanges is False.
                If Not _isNewTask OrElse (_isNewTask AndAlso Not TaskHasUnsavedChanges) Then
                    _feedsCounts.ShowFeeds()
                End If
            End If
        End Function

        Public Async Function LoadTaskAsync(taskUID As Guid) As System.Threading.Tasks.Task

            ' The ID waits in _tasksToLoad and is taken up after the running load ends. For
            ' example, if B and C arrive while A loads, then A, B and C load in that order, and
            ' only C gets its details.
            If IsBusy Then
                _tasksToLoad.Enqueue(taskUID)
                Return
            End If

            Try
                ' The Finally block lowers this counter again, so it stays balanced when loading
                ' throws.
                BusyOperations += 1
                _taskUID = taskUID
                States = New ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid))(Await GetStates(_context))
                Types = New ObjectModel.ReadOnlyCollection(Of Models.Common.NameValuePair(Of Guid))(Await GetTypes(_context))

                ' GetTask runs inside Task.Factory.StartNew and is awaited; its result may be
                ' Nothing, which the lines below allow for.
                Dim loadedTask As Models.TaskManagement.TaskData = Await System.Threading.Tasks.Task.Factory.StartNew(Function() _repository.Tasks.GetTask(taskUID))

                Task = loadedTask
                ' CanPrint is raised only after all name properties are set.
                _canPrint = _printTaskCommand IsNot Nothing
                ' Both are Nothing when no task was found.
                _oldRoot = loadedTask?.RootUID
                _previousState = loadedTask?.StateUID

                Dim notAssigned As String = _localizationService?.NotAssigned

                ' Most names fall back to notAssigned when the task or its link ID is missing.
                ' Parent and project check for Guid.Empty instead, the project uses its own
                ' localized text, and the creator name is taken without an ID check.
                TaskEmploymentName = If(loadedTask Is Nothing OrElse Not loadedTask.EditorUID.HasValue, notAssigned, loadedTask.EditorName)
                TaskEventName = If(loadedTask Is Nothing OrElse Not loadedTask.EventUID.HasValue, notAssigned, loadedTask.EventName)
                TaskTeamName = If(loadedTask Is Nothing OrElse Not loadedTask.TeamUID.HasValue, notAssigned, loadedTask.TeamName)
                TaskCreatorName = If(loadedTask Is Nothing, notAssigned, loadedTask.CreatorName)
                TaskCustomerName = If(loadedTask Is Nothing OrElse Not loadedTask.CustomerId.HasValue, notAssigned, loadedTask.CustomerName)
                TaskCustomerPartnerName = If(loadedTask Is Nothing OrElse Not loadedTask.CustomerContactPersonId.HasValue, notAssigned, loadedTask.CustomerContactPersonName)
                TaskCustomerProjectName = If(loadedTask Is Nothing OrElse Not loadedTask.CustomerProjectId.HasValue, notAssigned, loadedTask.CustomerProjectName)
                TaskParentName = If(loadedTask Is Nothing OrElse loadedTask.ParentUID = Guid.Empty, notAssigned, loadedTask.ParentName)
                TaskProjectName = If(loadedTask Is Nothing OrElse loadedTask.ProjectUID = Guid.Empty, _localizationService?.NotAssignedTaskProject, loadedTask.ProjectName)
                TaskAssistentName = If(loadedTask Is Nothing OrElse Not loadedTask.AssistentUID.HasValue, notAssigned, loadedTask.AssistentName)
                TaskObserverName = If(loadedTask Is Nothing OrElse Not loadedTask.ObserverUID.HasValue, notAssigned, loadedTask.ObserverName)
                SprintName = If(loadedTask Is Nothing OrElse Not loadedTask.SprintUID.HasValue, notAssigned, loadedTask.SprintName)

                OnPropertyChanged("CanPrint")
            Catch ex As Exception
                _exceptionHandler?.HandleException("Fehler beim Laden der Aufgabendetails", ex, "LoadTaskAsync")
            Finally
                BusyOperations -= 1
            End Try

            ' A queued ID is loaded recursively. Details are loaded only when the queue is empty,
            ' so a superseded task never gets them.
            Dim nextTaskUID As Guid = Guid.Empty
            If _tasksToLoad.TryDequeue(nextTaskUID) Then
                Await LoadTaskAsync(nextTaskUID)
            Else
                TryLoadTaskDetails(taskUID)
            End If
        End Function

        ''' <summary>
        ''' Shows a new task made from the presets, in the standard task state, as a stored task is
        ''' shown; the next save stores it with its "Erstellt" history entry.
        ''' </summary>
        Public Async Function LoadNewTaskAsync(presets As Models.Tasks.NewTaskData) As System.Threading.Tasks.Task
            Dim newTask = Await System.Threading.Tasks.Task.Factory.StartNew(Function() GetTaskFromNewTaskData(_repository.States.GetDefaultState(StatuswerteTypen.Task)?.StateUID, presets))
            ' The task is added before LoadTaskAsync runs because that method loads it by UID
            ' through _repository.Tasks.
            _repository.Tasks.Add(newTask)
            Await LoadTaskAsync(newTask.TaskUID)
            ' These flags are set after loading, so the load itself cannot see the task as new.
            _isNewTask = True
            TaskHasUnsavedChanges = True
        End Function

        ''' <summary>
        ''' As an Async Sub it cannot be awaited, so every failure is caught and handed to the
        ''' exception handler here.
        ''' </summary>
        Private Async Sub TryLoadTaskDetails(taskUID As Guid)
            Try
                BusyOperations += 1

                ' The repeat is looked up only when the loaded task has a RepeatUID; otherwise
                ' Repeat is cleared.
                Repeat = If(Task Is Nothing OrElse Not Task.RepeatUID.HasValue, Nothing, Await _context.RepeatsSet.FindAsync(Task.RepeatUID.Value))

                Dim taskDetails = Await System.Threading.Tasks.Task.Factory.StartNew(Function() GetTaskData(taskUID))

                ' The tuple items are mapped by position in the order GetTaskData builds them.
                Tags = taskDetails.Item5
                Actions = taskDetails.Item2
                MeetingLinks = taskDetails.Item4
                HistoryEntries = taskDetails.Item3
                VersionInfo = taskDetails.Item1

                Await _notesViewModel?.LoadNotesAsync(NotizenLinkTypen.Aufgaben, taskUID, Nothing)
                Await _reminder.LoadReminderAsync(ErinnerungenLinkTypen.Aufgabe, taskUID, _employmentUID)

                ' Feeds load only when a feeds-count object exists.
                If _feedsCounts IsNot Nothing Then
                    Await _feedsCounts?.LoadFeedsAsync(_employmentUID, LinkTypes.Task, taskUID)
                End If

                ' The read mark is written last, after every detail has loaded without throwing.
                Await CreateReadMarkAsync(taskUID)
            Catch ex As Exception
                _exceptionHandler?.HandleException("Fehler beim Laden der Aufgabendetails", ex, "TryLoadTaskDetails")
            Finally
                BusyOperations -= 1
            End Try
        End Sub

        ''' <summary>
        ''' The task's details in the order TryLoadTaskDetails takes them: version info, actions,
        ''' history, meeting links and tags.
        ''' </summary>
        Private Function GetTaskData(taskUID As Guid) As Tuple(Of VersionInfo, ObjectModel.ObservableCollection(Of TaskActionData), IEnumerable(Of TaskHistoryEntry), ObjectModel.ObservableCollection(Of MeetingLink), ObjectModel.ObservableCollection(Of TaskTagAssignment))
            ' ToList runs the tag query here, inside the background task, rather than later.
            Dim tags = (From x In _context.TaskTagsSet Where x.TaskUID = taskUID
                        Select New TaskTagAssignment With {.AssignmentUID = x.ZuordnungUID, .TagUID = x.TagUID, .TagName = x.Tags.Bezeichnung, .TagColor = x.Tags.Farbe}).ToList
            ' FirstOrDefault leaves the version info as Nothing when the task has none.
            Return Tuple.Create(_repository.VersionInfo.GetTaskInfo(taskUID).FirstOrDefault,
                                New ObjectModel.ObservableCollection(Of TaskActionData)(_repository.Actions.GetTaskActions(taskUID)),
                                _repository.HistoryEntries.GetEntries(taskUID),
                                New ObjectModel.ObservableCollection(Of MeetingLink)(_repository.MeetingLinks.GetMeetings(taskUID)),
                                New ObjectModel.ObservableCollection(Of TaskTagAssignment)(tags))
        End Function

        ''' <summary>
        ''' Marks the task as read by the user now: the user's earlier mark is moved to now, or a
        ''' first one is written.
        ''' </summary>
        Private Async Function CreateReadMarkAsync(taskUID As Guid) As System.Threading.Tasks.Task
            Await System.Threading.Tasks.Task.Factory.StartNew(
                Sub()
                    Dim mark = _repository.ReadMarks.GetReadMark(LesevermerkLinkTypen.Aufgabe, taskUID, _employmentUID)
                    ' Each user has at most one mark per task, because an existing mark is updated
                    ' rather than a second one added.
                    If mark Is Nothing Then
                        _repository.ReadMarks.Add(New Models.Common.ReadMark With {
                            .ReadMarkUID = Guid.NewGuid, .LinkType = LesevermerkLinkTypen.Aufgabe, .LinkUID = taskUID,
                            .EmploymentUID = _employmentUID, .ReadAt = Date.Now, .ReadWithProgram = CType(_progId, ProgrammIds)})
                    Else
                        mark.ReadAt = Date.Now
                        _repository.ReadMarks.MarkAsChanged(mark)
                    End If
                    ' A single SaveChanges stores either the new mark or the changed time.
                    _repository.ReadMarks.SaveChanges()
                End Sub)
        End Function

    End Class
End Namespace
