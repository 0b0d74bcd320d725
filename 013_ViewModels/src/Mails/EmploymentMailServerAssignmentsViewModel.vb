Imports System.Collections.ObjectModel
Imports Models.Mails
Imports ViewModels.Services

Namespace Mails
''' <summary>
''' The employments assigned to one mail server; an assignment can be removed.
''' </summary>
Public Class EmploymentMailServerAssignmentsViewModel
    Inherits AutoSaveViewModelBase

    Private ReadOnly _repository As IMailsUnitOfWork

    Public Sub New(repository As IMailsUnitOfWork, Optional services As IServicesFactory = Nothing)
        _repository = ArgumentNull(repository)
        SetServices(services)
    End Sub

    Private _assignments As New ObservableCollection(Of EmploymentMailServerAssignment)
    Public Property Assignments As ObservableCollection(Of EmploymentMailServerAssignment)
        Get
            Return _assignments
        End Get
        Private Set(value As ObservableCollection(Of EmploymentMailServerAssignment))
            _assignments = value
            OnPropertyChanged()
        End Set
    End Property

    Public Async Function LoadAssignmentsAsync(serverId As Guid) As Task
        Try
            BusyOperations += 1
            ' Assignments for serverId are fetched on a background task and sorted by
            ' EmploymentName. A failed load leaves the previous assignments in place.
            Assignments = New ObservableCollection(Of EmploymentMailServerAssignment)(Await Task.Factory.StartNew(Function() _repository.Assignments.GetServerAssignments(serverId).OrderBy(Function(x) x.EmploymentName).ToList()))
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingData)
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Public Sub RemoveAssignment(assignment As EmploymentMailServerAssignment)
        ' Nothing, or an assignment not in the list, returns before the repository is touched.
        ' Removing from the list first means a second call with the same assignment deletes
        ' nothing again.
        If assignment Is Nothing OrElse Not _assignments.Remove(assignment) Then Return
        _repository.Assignments.Delete(assignment)
        ' As in the mail server editor, each removal sets HasChanges and calls OnSaveChanges.
        HasChanges = True
        OnSaveChanges()
    End Sub

End Class
End Namespace
