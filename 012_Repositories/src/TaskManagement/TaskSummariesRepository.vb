' Builds day-by-day progress totals for a set of tasks from their history entries. Each task is
' weighted either as 1 or by its star points. The public method opens a read-only context and
' loads the relevant history entries and task values once. It then steps through each calendar day
' in the range and takes, per task, the newest entry up to that day. That entry classifies the
' task as completed, in progress or remaining, and the task values are summed per class.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.TaskManagement

Namespace TaskManagement

Public Class TaskSummariesRepository
   Implements ITaskSummariesRepository

   ''' <summary>
   ''' Invoked once per public call; the resulting context lives only for that call.
   ''' </summary>
   Private _contextFactory As Func(Of Entities)

   Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
      Me._contextFactory = contextFactory
   End Sub

   ''' <summary>
   ''' The union of these three lists filters the history query, and membership in them classifies a
   ''' task's latest state. Actions only in the remaining list leave a task among the remaining
   ''' ones, because they match neither other class.
   ''' </summary>
   Private Shared _taskCompletedEntryActions As New List(Of TaskHistorieAktionen) From {
      TaskHistorieAktionen.TAACH_UI_MARKED_DONE, TaskHistorieAktionen.TAACK_RAUS_AUS_LISTE_ERLEDIGT,
      TaskHistorieAktionen.TAACK_TASK_MARKED_DONE, TaskHistorieAktionen.TAACX_MANUAL_DELETE_STAR_PRO_BESCHRIFTUNG
   }
   Private Shared _taskWorkingEntryActions As New List(Of TaskHistorieAktionen) From {TaskHistorieAktionen.TAACH_UI_MARKED_IN_PROGRESS}
   Private Shared _taskRemainingEntryActions As New List(Of TaskHistorieAktionen) From {
      TaskHistorieAktionen.TAACS_TASK_NOT_DONE_ONCE
   }

   Public Function GetDailyTaskSummaries(taskIds As IEnumerable(Of Guid), from As Date, until As Date,
                                         summaryMode As TaskSummaryMode) As IList(Of TaskDaySummary) Implements ITaskSummariesRepository.GetDailyTaskSummaries
      ' Both queries inside are materialized with ToList, so the summaries are complete before the
      ' context is disposed.
      Using context As Entities = Me._contextFactory.Invoke.SetAsReadOnly
         Return Me.GetDailyTaskSummaries(context, taskIds, from, until, summaryMode)
      End Using
   End Function

   Private Function GetDailyTaskSummaries(context As Entities, taskIds As IEnumerable(Of Guid),
                                          from As Date, until As Date, mode As TaskSummaryMode) As IList(Of TaskDaySummary)
      ' Converted to Integer so the list can be compared with the history entry's action column
      ' inside the query.
      Dim entryActionsRelevantForTask As List(Of Integer) = _taskRemainingEntryActions.Union(_taskCompletedEntryActions).
         Union(_taskWorkingEntryActions).Cast(Of Integer).ToList
      ' Only entries inside the range from..until, both inclusive, are loaded. A task completed
      ' before from therefore has no entry here and counts as remaining.
      Dim allEntries As List(Of TaskChangeSet) = (
         From entry In context.HistorieneinträgeSet
         Where (
             entry.LinkTyp = 0 AndAlso taskIds.Contains(entry.LinkUID) AndAlso entry.Zeitpunkt IsNot Nothing AndAlso
             entry.Zeitpunkt.Value >= from AndAlso entry.Zeitpunkt <= until AndAlso
             entryActionsRelevantForTask.Contains(entry.Aktion)
         )
         Select New TaskChangeSet With {.Action = entry.Aktion, .TaskId = entry.LinkUID, .Timestamp = entry.Zeitpunkt.Value}).ToList

      Dim values As IEnumerable(Of TaskValue) = Me.GetTaskValues(context, taskIds, mode)

      Dim summaries As New List(Of TaskDaySummary)
      ' Days run from the start date up to until, with DayIndex starting at 1. From at 10:00 on
      ' some day and until at midnight two days later gives three summaries, DayIndex 1 to 3. From
      ' later than until gives an empty list.
      Dim currentDay = from.Date
      Dim dayIndex As Integer = 1
      While currentDay <= until
         ' Cumulative: each day sees the newest entry per task across all days so far, not only
         ' that day's changes.
         Dim currentDayEntries As IEnumerable(Of TaskChangeSet) = Me.GetCurrentChangesUntilDay(allEntries, currentDay)
         Dim completedTaskIds As List(Of Guid) = (
             From s In currentDayEntries
             Where _taskCompletedEntryActions.Contains(s.Action)
             Select s.TaskId).ToList
         Dim workingTaskIds As List(Of Guid) = (
             From s In currentDayEntries
             Where _taskWorkingEntryActions.Contains(s.Action)
             Select s.TaskId).ToList
         ' Tasks with no loaded entry fall here. Except also drops duplicate ids from taskIds.
         Dim remainingTaskIds As List(Of Guid) = taskIds.Except(workingTaskIds).Except(completedTaskIds).ToList

         ' Ids missing from the task table have no value and add nothing; an empty class sums to
         ' 0.
         summaries.Add(New TaskDaySummary With {
                          .Day = currentDay, .DayIndex = dayIndex,
                          .CompletedTasksValue = (From s In values Where completedTaskIds.Contains(s.TaskId)).
                              Sum(Function(s) s.Value),
                          .WorkingTasksValue = (From s In values Where workingTaskIds.Contains(s.TaskId)).
                              Sum(Function(s) s.Value),
                          .RemainingTasksValue = (From s In values Where remainingTaskIds.Contains(s.TaskId)).
                              Sum(Function(s) s.Value)
                          })
         currentDay = currentDay.AddDays(1)
         dayIndex += 1
      End While

      Return summaries
   End Function

   Private Function GetTaskValues(context As Entities, taskIds As IEnumerable(Of Guid),
                                  mode As TaskSummaryMode) As IEnumerable(Of TaskValue)
      ' The star column is cast to TaskPoints, which GetTaskValue turns into a weight.
      Dim allTasksWithPoints = (From task In context.TasksSet
                                Where taskIds.Contains(task.TaskUID)
                                Select New With {task.TaskUID, .points = CType(task.Stars, TaskPoints)}).ToList
      Dim tasksWithValues As New List(Of TaskValue)
      For Each taskPointEntry In allTasksWithPoints
         tasksWithValues.Add(New TaskValue With {.TaskId = taskPointEntry.TaskUID, .Value = Me.GetTaskValue(mode, taskPointEntry.points)})
      Next

      Return tasksWithValues
   End Function

   ''' <summary>
   ''' Count mode weighs every task as 1. Otherwise P5 gives 5.0, and a points value outside the
   ''' listed cases reaches the final Return and also gives 1.0.
   ''' </summary>
   Private Function GetTaskValue(mode As TaskSummaryMode, points As TaskPoints) As Double
      Select Case mode
         Case TaskSummaryMode.Count
            Return 1.0

         Case Else
            Select Case points
               Case TaskPoints.P1
                  Return 1.0
               Case TaskPoints.P13
                  Return 13.0
               Case TaskPoints.P2
                  Return 2.0
               Case TaskPoints.P3
                  Return 3.0
               Case TaskPoints.P5
                  Return 5.0
               Case TaskPoints.P8
                  Return 8.0
            End Select
      End Select

      Return 1.0
   End Function

   ''' <summary>
   ''' Groups entries up to the end of untilDay by task and keeps each task's newest entry. It is
   ''' rerun over the whole entry list for every day.
   ''' </summary>
   Private Function GetCurrentChangesUntilDay(entries As IEnumerable(Of TaskChangeSet), untilDay As Date) As IEnumerable(Of TaskChangeSet)
      Return (From entry In entries
                    Where entry.Timestamp.Date <= untilDay).
         GroupBy(Function(entry) entry.TaskId, Function(TaskId, a) New With {TaskId, .Group = a}).
         Select(Function(entry) New With {.Id = entry.TaskId, .Item = (From t In entry.Group Order By t.Timestamp Descending).FirstOrDefault}).
         Select(Function(entry) New TaskChangeSet With {.Action = entry.Item.Action, .TaskId = entry.Id, .Timestamp = entry.Item.Timestamp})
   End Function

   Private Class TaskChangeSet
      Public Property TaskId As Guid
      Public Property Timestamp As DateTime
      Public Property Action As TaskHistorieAktionen
   End Class

   Private Class TaskValue
      Public Property TaskId As Guid
      Public Property Value As Double
   End Class
End Class

End Namespace
