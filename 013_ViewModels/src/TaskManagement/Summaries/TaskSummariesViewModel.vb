Imports Models.Common
Imports Models.Solrotro.Tasks
Imports Models.TaskManagement
Imports ViewModels.Services

Namespace TaskManagement.Summaries
    ''' <summary>
    ''' The day-by-day summary of the board's tasks over the interval the board gives (remaining,
    ''' working and completed), counted in points or in tasks.
    ''' </summary>
    Public Class TaskSummariesViewModel
        Inherits ViewModelBase

        Private ReadOnly _repository As ITaskSummariesRepository
        Private ReadOnly _getInterval As Func(Of DateSpan)
        Private _taskIds As IList(Of Guid) = New List(Of Guid)

        Public Sub New(repository As ITaskSummariesRepository, Optional getInterval As Func(Of DateSpan) = Nothing, Optional services As IServicesFactory = Nothing)
            _repository = ArgumentNull(repository, Nothing, ".ctor")
            _getInterval = getInterval
            SetServices(services)
        End Sub

        Private _summaries As IList(Of TaskDaySummary) = New List(Of TaskDaySummary)
        Public ReadOnly Property Summaries As IList(Of TaskDaySummary)
            Get
                Return _summaries
            End Get
        End Property

        Private _summaryMode As TaskSummaryMode = TaskSummaryMode.Points
        ''' <summary>
        ''' Changing the mode counts the last tasks again.
        ''' </summary>
        Public Property SummaryMode As TaskSummaryMode
            Get
                Return _summaryMode
            End Get
            Set(value As TaskSummaryMode)
                If _summaryMode <> value Then
                    _summaryMode = value
                    OnPropertyChanged()
                    Dim reload = LoadAsync()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Sums up the given tasks over the interval; without an interval, or with no tasks, the
        ''' summary is empty.
        ''' </summary>
        Public Async Function LoadSummariesAsync(tasks As IEnumerable(Of BoardTask)) As Task
            _taskIds = If(tasks, Enumerable.Empty(Of BoardTask)()).Select(Function(t) t.TaskUID).Distinct().ToList()
            Await LoadAsync()
        End Function

        Private Async Function LoadAsync() As Task
            Dim interval = _getInterval?.Invoke()
            Dim taskIds = _taskIds
            Dim mode = _summaryMode
            Try
                BusyOperations += 1
                If interval Is Nothing OrElse taskIds.Count = 0 Then
                    _summaries = New List(Of TaskDaySummary)
                Else
                    _summaries = Await Task.Run(Function() _repository.GetDailyTaskSummaries(taskIds, interval.Start, interval.End, mode))
                End If
                OnPropertyChanged(NameOf(Summaries))
            Catch ex As Exception
                HandleException(ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class
End Namespace
