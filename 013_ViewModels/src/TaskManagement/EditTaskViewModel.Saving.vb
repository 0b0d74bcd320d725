Imports System.Data.Entity
Imports System.Threading
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports GLExports
Imports HumanResourcesEnums
Imports Models
Imports Models.ProjectManagement
Imports Models.TaskManagement
Namespace TaskManagement
Partial Public Class EditTaskViewModel
    Inherits ViewModelBase

    Public Async Function SaveAsync() As Task
        Try
            ' BusyOperations is a counter, so overlapping saves nest; Finally always undoes this
            ' increment, even after an error.
            BusyOperations += 1
            If _repeat Is Nothing AndAlso _task?.RepeatUID IsNot Nothing Then
                'Evtl. ist das Repeat jetzt gar nicht mehr notwendig, z.B wenn Wochenendy gar nicht mehr sein muss. Klar, dass dann ALLE Instanzen dieses Repeats entfernt werden. Aber entfernt werden können.
                Await RemoveRepeatAsync(_task.RepeatUID.Value)
                _task.RepeatUID = Nothing
                _repository.Tasks.MarkAsChanged(_task)
            ElseIf _repeat IsNot Nothing Then
                Await CreateOrChangeRepeats()

            End If

            Await Threading.Tasks.Task.Factory.StartNew(Sub() HackForReminder())
            AddHistoryEntries()

            Await Threading.Tasks.Task.Factory.StartNew(
                Sub()
                    _notesViewModel.HasChanges = False
                    _reminder.HasUnsavedChanges = False
                End Sub)
            _notesViewModel.HasChanges = False
            _reminder.HasUnsavedChanges = False
            ' The unit of work saves the task and its history; the context its tags and repeat. On
            ' failure, _isNewTask and TaskHasUnsavedChanges keep their values.
            Await Threading.Tasks.Task.Factory.StartNew(Sub() _repository.SaveChanges())
            Await _context.SaveChangesAsync()
            _isNewTask = False
            TaskHasUnsavedChanges = False
        Catch ex As Exception
            ' The error is reported, not rethrown, so callers' await still completes normally.
            _exceptionHandler?.HandleException("Fehler beim Speichern der Daten", ex, "SaveAsync")
        Finally
            BusyOperations -= 1
        End Try
    End Function

    ''' <summary>
    ''' The reminder child marks its edits in the reminders repository, which the task's data
    ''' context does not save; they are saved here, before the context.
    ''' </summary>
    Private Sub HackForReminder()
        If _reminder.HasUnsavedChanges Then _repository.Reminders.SaveChanges()
    End Sub

    ''' <summary>
    ''' Records the save in the task's history: created for a new task, a state change when the
    ''' state differs from the one loaded, else an edit. Nothing is recorded without task edits.
    ''' </summary>
    Private Sub AddHistoryEntries()
        If _task Is Nothing OrElse Not _taskHasUnsavedChanges Then Return
        Dim action = If(_isNewTask, TaskHistorieAktionen.Erstellt,
                        If(IsDifferent(_previousState, _task.StateUID), TaskHistorieAktionen.StatusGewechselt, TaskHistorieAktionen.Bearbeitet))
        _repository.HistoryEntries.Add(New Models.TaskManagement.TaskHistoryEntry With {
            .HistoryEntryUID = Guid.NewGuid, .Action = action, .ProgramId = _progId, .TaskUID = _task.TaskUID,
            .Time = Date.Now, .EmploymentUID = _employmentUID})
        _previousState = _task.StateUID
    End Sub

    Private Async Function RemoveRepeatAsync(repeatUID As Guid) As Task
        Dim repeat = Await _context.RepeatsSet.FindAsync(repeatUID)
        If repeat IsNot Nothing Then
            Select Case _context.Entry(repeat).State
                ' An added or detached repeat has no stored row to delete.
                Case EntityState.Added, EntityState.Detached
                Case Else
                    ' This counts stored rows, not pending changes. The repeat row is deleted only
                    ' when exactly one task still refers to it; otherwise it is detached, since
                    ' removing it from Local below would mark it deleted, and stays for the other
                    ' tasks.
                    Dim otherTasksWithRepeatCount = Await _context.TasksSet.CountAsync(Function(x) x.RepeatUID IsNot Nothing AndAlso x.RepeatUID.Value = repeatUID)
                    If otherTasksWithRepeatCount = 1 Then _context.RepeatsSet.Remove(repeat) Else _context.Entry(repeat).State = EntityState.Detached
            End Select
            _context.RepeatsSet.Local.Remove(repeat)
        End If
    End Function

    Private Async Function CreateOrChangeRepeats() As Task
        ' Only a newly added repeat gets this task attached; an existing repeat is left unchanged.
        If _repeat IsNot Nothing AndAlso _context.Entry(_repeat).State = EntityState.Added Then
            Await Threading.Tasks.Task.Factory.StartNew(Sub() _repeat.AddTask(_task))
        End If
    End Function

    Public Enum CustomerQuickSearchOptions As Integer
        Email = 0
        Telefone = 1
    End Enum

End Class
End Namespace
