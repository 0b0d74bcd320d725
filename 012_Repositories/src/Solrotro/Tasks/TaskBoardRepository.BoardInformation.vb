' Fills board tasks with per-task counts and builds id lookup tables held in class fields.
' SetBoardTaskInformation collects the task UIDs, fetches subtask, simple-list, feed and note
' counts through the given context, and writes them onto the tasks with SetCounts before calling
' SetMissingTaskGroupingInformation. SetInfos builds seven dictionaries, each mapping an id to one
' task that carries it.
Imports Models.Enums
Imports Lorvator.DataModels.HumanResources
Imports Lorvator.DataModels.HumanResources.Entities
Imports Models.Solrotro.Tasks
Imports Models.Extensions
Imports Models.Solrotro

Namespace Solrotro.Tasks

    Partial Public Class TaskBoardRepository
        Inherits TaskManagement.ListTaskRepository
        Implements ITaskBoardRepository

        ''' <summary>
        ''' Tasks whose id is Nothing are skipped, and grouping first gives unique keys, so
        ''' ToDictionary cannot fail on duplicates; for two tasks sharing SprintUID X,
        ''' _sprintInfos(X) holds the first of them in enumeration order.
        ''' </summary>
        Private Sub SetInfos(tasks As IEnumerable(Of BoardTask))

            _customerProjectInfos = tasks.Where(Function(s) s.CustomerProjectId.HasValue).GroupBy(Function(s) s.CustomerProjectId).ToDictionary(Function(s) s.Key.Value, Function(x) x.FirstOrDefault)
            _editorInfos = tasks.Where(Function(s) s.EditorUID.HasValue).GroupBy(Function(s) s.EditorUID).ToDictionary(Function(s) s.Key.Value, Function(x) x.FirstOrDefault)
            _sprintInfos = tasks.Where(Function(s) s.SprintUID.HasValue).GroupBy(Function(s) s.SprintUID).ToDictionary(Function(s) s.Key.Value, Function(x) x.FirstOrDefault)
            _stateInfos = tasks.Where(Function(s) s.StateUID.HasValue).GroupBy(Function(s) s.StateUID).ToDictionary(Function(s) s.Key.Value, Function(x) x.FirstOrDefault)
            _typeInfos = tasks.Where(Function(s) s.TypeUID.HasValue).GroupBy(Function(s) s.TypeUID).ToDictionary(Function(s) s.Key.Value, Function(x) x.FirstOrDefault)
            _goalInfos = tasks.Where(Function(s) s.GoalId.HasValue).GroupBy(Function(s) s.GoalId).ToDictionary(Function(s) s.Key.Value, Function(x) x.FirstOrDefault)
            _chapterInfos = tasks.Where(Function(s) s.ChapterId.HasValue).GroupBy(Function(s) s.ChapterId).ToDictionary(Function(s) s.Key.Value, Function(x) x.FirstOrDefault)
        End Sub

        Private Sub SetBoardTaskInformation(context As Entities, tasks As IEnumerable(Of BoardTask))

            ' Deferred query, so each of the four count calls below enumerates tasks again.
            Dim taskUids = tasks.Select(Function(s) s.TaskUID)
            Dim subTasksCounts = GetSubTaskCounts(context, taskUids)
            Dim simpleListCounts = GetSimpleListItemCounts(context, taskUids)
            Dim feedsCounts = GetFeedCounts(context, taskUids)
            Dim notesCounts = GetNoteCounts(context, taskUids)
            SetCounts(tasks, subTasksCounts, simpleListCounts, feedsCounts, notesCounts)
            SetMissingTaskGroupingInformation(context, tasks)
        End Sub

        ''' <summary>
        ''' Tuple counts hold the total in Item1 and the completed count in Item2; a task absent
        ''' from a dictionary keeps its current values for that count.
        ''' </summary>
        Private Sub SetCounts(tasks As IEnumerable(Of BoardTask), subTaskCounts As Dictionary(Of Guid, Tuple(Of Integer, Integer)), simpleListCounts As Dictionary(Of Guid, Tuple(Of Integer, Integer)), feedsCounts As Dictionary(Of Guid, Integer), notesCounts As Dictionary(Of Guid, Integer))
            ' Both locals are reused as out targets across lookups; each is read only after a
            ' successful TryGetValue.
            Dim count As Tuple(Of Integer, Integer) = Nothing
            Dim feedCount = 0
            For Each task In tasks
                If subTaskCounts.TryGetValue(task.TaskUID, count) Then
                    task.SubTasksCountTotal = count.Item1
                    task.SubTasksCountCompleted = count.Item2
                End If

                If simpleListCounts.TryGetValue(task.TaskUID, count) Then
                    task.SimpleListCountTotal = count.Item1
                    task.SimpleListCountCompleted = count.Item2
                End If

                If feedsCounts.TryGetValue(task.TaskUID, feedCount) Then
                    task.FeedsCount = feedCount
                End If

                ' Reuses feedCount as the out variable for the note count.
                If notesCounts.TryGetValue(task.TaskUID, feedCount) Then
                    task.NotesCount = feedCount
                End If
            Next
        End Sub

    End Class

End Namespace
