Imports System.Collections.ObjectModel
Imports Models.Mails
Imports ViewModels.Services

Namespace Mails
''' <summary>
''' Edits the mail servers: adds, removes and changes them and saves through the repository.
''' </summary>
Public Class EditMailServerViewModel
    Inherits AutoSaveViewModelBase

    ''' <summary>
    ''' Every add, delete and change mark goes through the Server member of this unit of work. They
    ''' collect there until SaveChangesAsync calls its SaveChanges.
    ''' </summary>
    Private ReadOnly _repository As IMailsUnitOfWork

    Public Sub New(repository As IMailsUnitOfWork, Optional services As IServicesFactory = Nothing)
        _repository = ArgumentNull(repository)
        SetServices(services)
    End Sub

    Private _servers As New ObservableCollection(Of MailServer)
    Public Property Servers As ObservableCollection(Of MailServer)
        Get
            Return _servers
        End Get
        Private Set(value As ObservableCollection(Of MailServer))
            _servers = value
            OnPropertyChanged()
            ' Replacing the list selects its first server, or Nothing when it is empty, so the
            ' selection never points into the discarded list.
            SelectedServer = _servers.FirstOrDefault()
        End Set
    End Property

    Private _selectedServer As MailServer
    Public Property SelectedServer As MailServer
        Get
            Return _selectedServer
        End Get
        Set(value As MailServer)
            ' Assigning the server already selected raises no PropertyChanged.
            If Equals(_selectedServer, value) Then Return
            _selectedServer = value
            OnPropertyChanged()
        End Set
    End Property

    Public Async Function LoadServersAsync() As Task
        Try
            BusyOperations += 1
            ' The query and the SortId sort run on a background task. If either throws, the
            ' Servers setter is never reached, so the old list and selection stay.
            Servers = New ObservableCollection(Of MailServer)(Await Task.Factory.StartNew(Function() _repository.Server.GetMailServers().OrderBy(Function(x) x.SortId).ToList()))
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorLoadingMailServers)
        Finally
            BusyOperations -= 1
        End Try
    End Function

    Public Sub AddServer()
        ' The new server's SortId is one above the current maximum; for example SortIds 1, 3 and 2
        ' give 4. An empty list starts at 1.
        Dim server As New MailServer With {.Id = Guid.NewGuid(), .Color = -1, .SortId = If(_servers.Any(), _servers.Max(Function(x) x.SortId) + 1, 1)}
        _repository.Server.Add(server)
        ' The server is added through the field, not the Servers setter, so the selection is not
        ' reset to the first server before the new one is selected.
        _servers.Add(server)
        SelectedServer = server
        OnServerChanged()
    End Sub

    Public Sub RemoveSelectedServer()
        If _selectedServer Is Nothing Then Return
        _repository.Server.Delete(_selectedServer)
        _servers.Remove(_selectedServer)
        ' After removal the first remaining server is selected, or Nothing when the list is now
        ' empty.
        SelectedServer = _servers.FirstOrDefault()
        OnServerChanged()
    End Sub

    ''' <summary>
    ''' Call after a property of the selected server was edited.
    ''' </summary>
    Public Sub MarkSelectedServerAsChanged()
        If _selectedServer Is Nothing Then Return
        _repository.Server.MarkAsChanged(_selectedServer)
        OnServerChanged()
    End Sub

    ''' <summary>
    ''' Every add, remove or edit ends here. HasChanges stays True until SaveChangesAsync completes,
    ''' so a failed save leaves it set.
    ''' </summary>
    Private Sub OnServerChanged()
        HasChanges = True
        OnSaveChanges()
    End Sub

    Public Async Function SaveChangesAsync() As Task
        Try
            BusyOperations += 1
            ' SaveChanges runs on a background task. HasChanges is cleared only when it returns
            ' without throwing.
            Await Task.Factory.StartNew(Sub() _repository.Server.SaveChanges())
            HasChanges = False
        Catch ex As Exception
            HandleException(ex, Function(s) s.ErrorSavingData)
        Finally
            BusyOperations -= 1
        End Try
    End Function

End Class
End Namespace
