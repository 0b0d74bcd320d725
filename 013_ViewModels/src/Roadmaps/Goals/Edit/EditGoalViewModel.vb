Imports Models.Roadmaps.Goals
Imports ViewModels.Services

Namespace Roadmaps.Goals.Edit
    ''' <summary>
    ''' The goal selected in a roadmap's content, for editing. The content list marks and saves the
    ''' goal's edits; each edit is also told to the listener the selection came with.
    ''' </summary>
    Public Class EditGoalViewModel
        Inherits AutoSaveViewModelBase

        Private _notifyContentChanged As INotifyContentChanged

        Public Sub New(Optional services As IServicesFactory = Nothing)
            SetServices(services)
        End Sub

        Private _goal As Goal
        Public ReadOnly Property Goal As Goal
            Get
                Return _goal
            End Get
        End Property

        Public ReadOnly Property IsGoalSelected As Boolean
            Get
                Return _goal IsNot Nothing
            End Get
        End Property

        Public Function SelectedGoalChangedAsync(goal As Goal, Optional notifyContentChanged As INotifyContentChanged = Nothing) As Task
            If _goal IsNot Nothing Then RemoveHandler _goal.PropertyChanged, AddressOf HandleGoalPropertyChanged
            _goal = goal
            If _goal IsNot Nothing Then AddHandler _goal.PropertyChanged, AddressOf HandleGoalPropertyChanged
            _notifyContentChanged = notifyContentChanged
            OnPropertyChanged(NameOf(Me.Goal))
            OnPropertyChanged(NameOf(IsGoalSelected))
            Return Task.CompletedTask
        End Function

        Private Sub HandleGoalPropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            _notifyContentChanged?.OnContentChanged()
        End Sub
    End Class
End Namespace
