Imports System.Windows.Input

''' <summary>
''' This is the class that used for commands/tasks performed by the UI.
''' </summary>
Public Class DelegatedCommand
    Implements ICommand

#Region "Class Members"
    Private _action As Action
    Private _canExecute As Func(Of Boolean)
#End Region

    ''' <summary>
    ''' Both delegates are required: CanExecute and Execute invoke them with no null check, and the
    ''' command parameter is ignored by both.
    ''' </summary>
    Public Sub New(ByVal action As Action, ByVal canExecute As Func(Of Boolean))
        _action = action
        _canExecute = canExecute
    End Sub

    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return _canExecute.Invoke()
    End Function

    ''' <summary>
    ''' When called by the UI, executes every registered canExecuteChanged event handler.
    ''' This method should be called whenever the state of the application changes in
    ''' a way that enable/disable status of a command should change. Typically this would
    ''' be sometime whenever there are property changes in any of the attributes that are
    ''' used to determine the command execute-ability. Any class that implements 
    ''' INotifyPropertyChanged can do this, but typically a ViewModel would.  NOTE that
    ''' WPF uses the CommandManager to call every registered handler to detect state 
    ''' change, this can lead to a memory leak if you aren't careful. Since we are NOT 
    ''' inheriting from CommandBase, we don't need to use the WeakReference based 
    ''' implementation.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    ''' <summary>
    ''' Call this whenever a value read by the canExecute delegate changes. Listeners only query
    ''' CanExecute again when this event is raised, with this command as sender.
    ''' </summary>
    Public Sub ConditionsChanged()
        RaiseEvent CanExecuteChanged(Me, New EventArgs())
    End Sub

    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        _action.Invoke()
    End Sub

End Class
