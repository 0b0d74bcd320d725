' Adapts a parameterless action and a Boolean condition to ICommand, ignoring the command
' parameter in both CanExecute and Execute; listeners such as bound controls re-query CanExecute
' only when ConditionsChanged raises CanExecuteChanged.
Imports System
Imports System.Windows.Input

Public Class DelegatedCommand
    Implements ICommand

    Private _action As Action
    Private _canExecute As Func(Of Boolean)

    Public Sub New(action As Action, canExecute As Func(Of Boolean))
        _action = action
        _canExecute = canExecute
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return _canExecute.Invoke
    End Function
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
    ''' <summary>
    ''' Call this after any state read by the condition changes; nothing here raises
    ''' CanExecuteChanged automatically.
    ''' </summary>
    Public Sub ConditionsChanged()
        RaiseEvent CanExecuteChanged(Me, New EventArgs)
    End Sub

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _action.Invoke()
    End Sub
End Class
