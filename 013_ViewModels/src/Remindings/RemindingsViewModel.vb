Imports System.Collections.ObjectModel
Imports Models.Remindings

Namespace Remindings
''' <summary>
''' The user's remindings that are due, which IShowRemindingsCommand shows. The user is the
''' employment of the environment provider; without one nothing is loaded.
''' </summary>
Public Class RemindingsViewModel
    Inherits AutoSaveViewModelBase

    ''' <summary>
    ''' Shared with subclasses, which pass their own queries to LoadAsync. LoadAsync takes a query
    ''' over the employment id, runs it on a background task and replaces Remindings with the
    ''' result.
    ''' </summary>
    Protected ReadOnly Repository As IRemindingsRepository

    Public Sub New(repository As IRemindingsRepository, Optional services As Services.IServicesFactory = Nothing)
        Me.Repository = repository
        SetServices(services)
    End Sub

    Private _remindings As New ObservableCollection(Of Reminding)
    Public Property Remindings As ObservableCollection(Of Reminding)
        Get
            Return _remindings
        End Get
        Private Set(value As ObservableCollection(Of Reminding))
            _remindings = value
            OnPropertyChanged()
        End Set
    End Property

    Public Function LoadRemindingsAsync() As Task
        ' Date.Now is read when the query runs on the background task, not when the call is made.
        Return LoadAsync(Function(employmentId) Repository.GetRemindings(employmentId, Date.Now))
    End Function

    Protected Async Function LoadAsync(getRemindings As Func(Of Guid, IEnumerable(Of Reminding))) As Task
        ' Without an employment id the list is emptied at once, with no repository call and no
        ' busy count.
        Dim employmentId = GetUserEmploymentId()
        If Not employmentId.HasValue Then
            Remindings = New ObservableCollection(Of Reminding)
            Return
        End If
        Try
            BusyOperations += 1
            ' ToList runs inside the task, so the query is enumerated off the caller's thread. On
            ' failure the previous list stays.
            Remindings = New ObservableCollection(Of Reminding)(Await Task.Factory.StartNew(Function() getRemindings(employmentId.Value).ToList()))
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingData)
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
