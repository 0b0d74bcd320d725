''' <summary>
''' Gathers repositories whose saving is deferred and flushes them together. Adding a repository
''' registers it once, ignoring null and already-held ones, and sets its HasLateSaver flag.
''' LateSaveChanges calls each registered repository in insertion order. Clear resets every flag to
''' False before emptying the list, so a cleared repository can be added again.
''' </summary>
Public Class LateSavingCommand
  Implements ViewModels.Repositories.ILateSavingCommand

  Private _repositories As List(Of Models.Repositories.ILateSavingRepository)

  Public Sub New()
    _repositories = New List(Of Models.Repositories.ILateSavingRepository)
  End Sub

  Public Sub AddLateSavingRepository(repository As Models.Repositories.ILateSavingRepository) Implements ViewModels.Repositories.ILateSavingCommand.AddLateSavingRepository
    If repository IsNot Nothing AndAlso Not _repositories.Contains(repository) Then
      _repositories.Add(repository)
      repository.HasLateSaver = True
    End If
  End Sub

  Public Sub LateSaveChanges() Implements ViewModels.Repositories.ILateSavingCommand.LateSaveChanges
    For Each repository In _repositories
      repository.LateSaveChanges()
    Next
  End Sub

  Public Sub Clear() Implements ViewModels.Repositories.ILateSavingCommand.Clear
    For Each repository In _repositories
      repository.HasLateSaver = False
    Next
    _repositories.Clear()
  End Sub
End Class
