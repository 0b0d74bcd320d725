Imports Models.Events
Imports ViewModels.Services
Imports ViewModels.TaskManagement

Namespace EventManagement
    ''' <summary>
    ''' The tasks of the selected event; with ShowOnlyTasksOfSelectedEditor only those of the
    ''' editor selected in the event's editors list.
    ''' </summary>
    Public Class EventTasksViewModel
        Inherits TaskListViewModel

        ''' <summary>
        ''' Read each time the filter is set, so the filter uses whichever editor is selected at
        ''' that moment; a Nothing delegate counts as no editor.
        ''' </summary>
        Private ReadOnly _getSelectedEditor As Func(Of EventEditor)

        Public Sub New(repository As IEventsUnitOfWork, userEmploymentId As Guid, services As IServicesFactory,
                       createTaskCommand As Tasks.ICreateTaskCommand, editTaskCommand As Tasks.IEditTaskCommand,
                       createActionCommand As ICreateJobActionCommand, editActionCommand As IEditJobActionCommand,
                       createViewCommand As Common.ICreateViewCommand, getSelectedEditor As Func(Of EventEditor))
            ' The base class works on the task unit of work taken from the events repository,
            ' together with the create and edit task commands.
            MyBase.New(repository.EditTaskUnitOfWork, services, createTaskCommand, editTaskCommand)
            _getSelectedEditor = getSelectedEditor
        End Sub

        Private _showOnlyTasksOfSelectedEditor As Boolean
        Public Property ShowOnlyTasksOfSelectedEditor As Boolean
            Get
                Return _showOnlyTasksOfSelectedEditor
            End Get
            Set(value As Boolean)
                ' Setting the value it already holds returns early, so there is no PropertyChanged
                ' and no refiltering.
                If _showOnlyTasksOfSelectedEditor = value Then Return
                _showOnlyTasksOfSelectedEditor = value
                OnPropertyChanged()
                SetEditorFilter(value)
            End Set
        End Property

        ''' <summary>
        ''' Without a selected editor every task is shown.
        ''' </summary>
        Public Sub SetEditorFilter(onlySelectedEditor As Boolean)
            Dim editor = _getSelectedEditor?.Invoke()
            If onlySelectedEditor AndAlso editor IsNot Nothing Then
                ' The lambda captures this editor, so once another editor is selected
                ' SetEditorFilter must run again for the list to follow. Tasks with no EditorUID
                ' are hidden while filtering.
                SetVisibleTasks(Function(t) t.EditorUID.HasValue AndAlso t.EditorUID.Value = editor.EmploymentUID)
            Else
                SetVisibleTasks(Function(t) True)
            End If
        End Sub

        Public Async Sub HandleSelectedEventChanged(ev As [Event])
            ' Without an event, Guid.Empty is passed as the link id. As an Async Sub, the caller
            ' does not wait for the load to finish.
            Await LoadTasks(TaskLinkTyp.Event, If(ev?.EventUID, Guid.Empty))
        End Sub

    End Class
End Namespace
