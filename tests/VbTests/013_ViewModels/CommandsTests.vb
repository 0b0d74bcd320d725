Imports ViewModels
Imports Xunit

Public Class CommandsTests

    <Fact>
    Public Sub DelegateCommand_RunsTheActionOnlyWhileItCanExecute()
        Dim runs = 0
        Dim enabled = False
        ' The condition is read on every call, so flipping the local variable is enough to enable
        ' the command.
        Dim command As New DelegateCommand(Sub() runs += 1, Function() enabled)
        ' Execute checks the condition itself, so the action does not run while it is false.
        command.Execute(Nothing)
        Assert.Equal(0, runs)
        enabled = True
        Assert.True(command.CanExecute(Nothing))
        command.Execute(Nothing)
        Assert.Equal(1, runs)
    End Sub

    <Fact>
    Public Sub DelegatedCommand_AsksTheConditionAndTellsWhenItChanged()
        Dim runs = 0
        Dim enabled = False
        Dim changes = 0
        Dim command As New DelegatedCommand(Sub() runs += 1, Function() enabled)
        ' Counts CanExecuteChanged, which this command raises only when ConditionsChanged is
        ' called.
        AddHandler command.CanExecuteChanged, Sub(s, e) changes += 1
        Assert.False(command.CanExecute(Nothing))
        enabled = True
        ' One call to ConditionsChanged raises the event once, and the next CanExecute then sees
        ' the new value.
        command.ConditionsChanged()
        Assert.Equal(1, changes)
        Assert.True(command.CanExecute(Nothing))
        command.Execute(Nothing)
        Assert.Equal(1, runs)
    End Sub

End Class
