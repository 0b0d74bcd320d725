Imports Models.Solrotro.Tasks
Imports Models.TELDARA

Namespace Solrotro.Tasks
    Partial Public Class TaskBoardViewModel
        ''' <summary>
        ''' Asks the view to bring the given task into focus.
        ''' </summary>
        Public Delegate Sub FocusTaskEventHandler(sender As Object, task As BoardTask)
        ''' <summary>
        ''' Tells the view that the board's tasks were loaded again.
        ''' </summary>
        Public Delegate Sub RefreshTasksEventHandler(sender As Object)
        ''' <summary>
        ''' Tells the view that a task moved to another state.
        ''' </summary>
        Public Delegate Sub TaskStateChangedEventHandler(sender As Object, task As BoardTask)

        Partial Public Class TasksStorage
            ''' <summary>
            ''' A task of the storage that was added, removed or edited from outside.
            ''' </summary>
            Public Class TaskChangedEventArgs
                Inherits EventArgs

                Public Sub New(item As BoardTask, items As IEnumerable(Of BoardTask), changeType As ChangeType)
                    Me.Item = item
                    Me.Items = items
                    Me.ChangeType = changeType
                End Sub

                Public ReadOnly Property Item As BoardTask
                Public ReadOnly Property Items As IEnumerable(Of BoardTask)
                Public ReadOnly Property ChangeType As ChangeType
            End Class
        End Class
    End Class
End Namespace
