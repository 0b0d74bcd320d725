Imports HumanResourcesEnums
Imports Models.Common
Imports Models.TaskManagement
Imports ViewModels.Services

Namespace TaskManagement
    ''' <summary>
    ''' Shows one task in a side panel of another screen (task board, my day, roadmap, room
    ''' reservation, event) and lets it be edited there. Edits are marked in the data components
    ''' that the screen shares, which the screen saves; without a screen listening, it saves them
    ''' itself.
    ''' </summary>
    Public Class FlatTaskViewModel
        Inherits AutoSaveViewModelBase

        Private ReadOnly _dataComponents As IFlatTaskDataComponentSystem
        Private ReadOnly _commands As CommandComponentSystem
        Private ReadOnly _useCommandLateSave As Boolean
        Private _contentChanged As INotifyContentChanged

        ''' <summary>
        ''' A panel without data components: it shows the task it is given and marks nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(dataComponents As IFlatTaskDataComponentSystem, Optional services As IServicesFactory = Nothing, Optional commands As CommandComponentSystem = Nothing, Optional useCommandLateSave As Boolean = False)
            _dataComponents = ArgumentNull(dataComponents, Nothing, ".ctor")
            SetServices(services)
            _commands = commands
            _useCommandLateSave = useCommandLateSave
        End Sub

        ''' <summary>
        ''' Raised when the shown task was edited; orderProperty tells whether the change moves the
        ''' task within a sorted or grouped list.
        ''' </summary>
        Public Event TaskChanged(sender As Object, orderProperty As Boolean)

        Private _task As TaskData
        Public Property Task As TaskData
            Get
                Return _task
            End Get
            Private Set(value As TaskData)
                _task = value
                OnPropertyChangedTaskDetail()
            End Set
        End Property

        Public ReadOnly Property IsTaskSelected As Boolean
            Get
                Return _task IsNot Nothing
            End Get
        End Property

        Private _states As IList(Of State) = New List(Of State)
        Public ReadOnly Property States As IList(Of State)
            Get
                Return _states
            End Get
        End Property

        Private _types As IList(Of Models.Common.Type) = New List(Of Models.Common.Type)
        Public ReadOnly Property Types As IList(Of Models.Common.Type)
            Get
                Return _types
            End Get
        End Property

        ''' <summary>
        ''' Loads the task states and types the panel offers.
        ''' </summary>
        Public Async Function InitializeAsync() As System.Threading.Tasks.Task
            If _dataComponents Is Nothing Then Return
            Try
                BusyOperations += 1
                Dim metaData = Await System.Threading.Tasks.Task.Run(Function() (_dataComponents.States.GetStates(StatuswerteTypen.Task, False).ToList(), _dataComponents.Types.GetTypes(TypTypen.Aufgaben).ToList()))
                _states = metaData.Item1
                _types = metaData.Item2
                OnPropertyChanged(NameOf(States))
                OnPropertyChanged(NameOf(Types))
            Catch ex As Exception
                HandleException(ex)
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Function SetTask(task As TaskData) As System.Threading.Tasks.Task
            Me.Task = task
            HasChanges = False
            Return System.Threading.Tasks.Task.CompletedTask
        End Function

        Public Async Function LoadTaskAsync(taskUID As Guid) As System.Threading.Tasks.Task
            If taskUID = Guid.Empty OrElse _dataComponents Is Nothing Then
                Clear()
                Return
            End If
            Try
                BusyOperations += 1
                Await SetTask(Await System.Threading.Tasks.Task.Run(Function() _dataComponents.Tasks.GetTask(taskUID)))
            Catch ex As Exception
                HandleException(ex)
                Clear()
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Shows the task selected in another list; contentChanged, when given, hears of the
        ''' task's edits.
        ''' </summary>
        Public Sub HandleSelectedTaskChanged(task As TaskData, contentChanged As INotifyContentChanged)
            _contentChanged = contentChanged
            SetTask(task)
        End Sub

        Public Sub Clear()
            Task = Nothing
            HasChanges = False
        End Sub

        ''' <summary>
        ''' Tells the panel's binding that the task was changed from outside.
        ''' </summary>
        Public Sub OnPropertyChangedTaskDetail()
            OnPropertyChanged(NameOf(Task))
            OnPropertyChanged(NameOf(IsTaskSelected))
        End Sub

        ''' <summary>
        ''' Marks an edit of the shown task: in the data components, to the screen that shares them
        ''' and to the lists that show the task.
        ''' </summary>
        Public Sub MarkTaskChanged(Optional orderProperty As Boolean = False)
            If _task Is Nothing OrElse _dataComponents Is Nothing Then Return
            _dataComponents.Tasks.MarkAsChanged(_task)
            HasChanges = True
            RaiseEvent TaskChanged(Me, orderProperty)
            _contentChanged?.OnContentChanged()
            SaveChanges()
        End Sub

        Public Overrides Sub SaveChanges()
            If UseAutoSave Then
                MyBase.SaveChanges()
            ElseIf HasChanges Then
                _dataComponents?.SaveChanges()
                HasChanges = False
            End If
        End Sub

    End Class
End Namespace
