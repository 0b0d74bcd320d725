' Wraps a parameterless action and an optional predicate as an ICommand for binding; both ignore
' the command parameter.
Imports System.Windows.Input

Public Class DelegateCommand
    Implements ICommand

    Private _action As Action
    Private _canExecute As Func(Of Boolean)
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub New(action As Action)
        _action = action
    End Sub

    Public Sub New(action As Action, canExecute As Func(Of Boolean))
        _action = action
        _canExecute = canExecute
    End Sub

    Public Sub Execute(parameter As Object) Implements ICommand.Execute

        ' Execute checks the predicate again itself, so a call made while disabled does nothing.
        If CanExecute(Nothing) AndAlso _action IsNot Nothing Then
            _action.Invoke()
        End If
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate, the command is always enabled.
        Return If(_canExecute Is Nothing, True, _canExecute.Invoke())
    End Function

End Class
