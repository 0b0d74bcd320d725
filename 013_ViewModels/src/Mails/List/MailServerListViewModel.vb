' Loads the mail servers for the current user's employment on a background task, turns each one
' into a list item limited to the inbox box type, and sorts the items by SortId. When an inbox
' client is available, it also marks whether each server can be reached. Assigning Servers selects
' the first entry, and every change of selection raises property notifications and the
' SelectedMailServerChanged event. Edits go through an optional command factory, and the list is
' reloaded only when the edit reports a change.
Imports Models.Mails
Imports ViewModels.Services
Imports ViewModels.Mails.Messages

Namespace Mails.List
Public Class MailServerListViewModel
	Inherits ViewModelBase
	Implements ISelectedMailServerChangedMessanger


	Private _repository As IMailsUnitOfWork
	Private _commands As IMailsCommandsFactory


	Public Sub New(repository As IMailsUnitOfWork, Optional services As IServicesFactory = Nothing, Optional commands As IMailsCommandsFactory = Nothing)
		_repository = ArgumentNull(repository)
		Me.ServicesFactory = services
		_commands = commands
	End Sub


	Private Event SelectedServerChanged As ISelectedMailServerChangedMessanger.SelectedMailServerChangedEventHandler Implements ISelectedMailServerChangedMessanger.SelectedMailServerChanged
	Private Sub OnSelectedServerChanged(server As MailServer)
		RaiseEvent SelectedServerChanged(Me, server)
	End Sub

	Private _servers As List(Of ListMailServer) = New List(Of ListMailServer)

	Public Property Servers As List(Of ListMailServer)
		Get
			Return _servers
		End Get
		Set
			' The equality check stops a reassignment of the same list from raising notifications
			' again and resetting the selection.
			If Object.Equals(_servers, Value) = False Then
				_servers = Value
				OnPropertyChanged()

				' A new list always moves the selection to its first entry, or to Nothing when the
				' list is null or empty, and that raises the selection event.
				Me.SelectedServer = If(Value Is Nothing, Nothing, Value.FirstOrDefault())

			End If
		End Set
	End Property


	Private _selectedServer As ListMailServer

	Public Property SelectedServer As ListMailServer
		Get
			Return _selectedServer
		End Get
		Set
			If Object.Equals(_selectedServer, Value) = False Then
				_selectedServer = Value
				OnPropertyChanged()
				OnPropertyChanged(NameOf(IsServerSelected))
				' Listeners also receive Nothing when the selection is cleared, for example when
				' the list becomes empty.
				OnSelectedServerChanged(Value)
			End If
		End Set
	End Property

	Public ReadOnly Property IsServerSelected As Boolean
		Get
			Return _selectedServer IsNot Nothing
		End Get
	End Property


	Private Function GetServers() As List(Of ListMailServer)
		Dim employmentId = GetUserEmploymentId()
		' Without an employment id the result is an empty list, not Nothing, so Servers stays
		' non-null after a load.
		If employmentId Is Nothing Then
			Return New List(Of ListMailServer)
		End If

		Dim boxTypes As MailServerBoxTypes() = {MailServerBoxTypes.Inbox}

		Dim servers = _repository.Server.GetEmploymentMailServer(employmentId.Value).Select(Function(server) ListMailServer.Create(server, boxTypes)).OrderBy(Function(s) s.SortId).ToList()

		' Reachability is set only when both a command factory and an inbox client exist;
		' otherwise CanReachServer keeps the value that ListMailServer.Create gave it.
		Dim inboxClient = _commands?.GetInboxClient()
		If inboxClient IsNot Nothing Then
			For Each server In servers
				server.CanReachServer = inboxClient.CanReachServer(server)
			Next
		End If

		Return servers
	End Function

	Public ReadOnly Property CanEditMailServers As Boolean
		Get
			Return _commands?.GetEditMailServersCommand() IsNot Nothing
		End Get
	End Property

	Public Async Function LoadMailServersAsync() As Task
		' The busy counter is lowered again in Finally, so it stays balanced even when loading
		' throws.
		BusyOperations += 1
		LNS_StartLoading(Function(s) s.ReportProgressLoadingMailServers)

		Dim t As Task(Of List(Of ListMailServer))
		Try
			' The repository query and the reachability checks run on a pool task. An exception
			' from them surfaces at the Await and goes to HandleException, leaving Servers
			' unchanged.
			t = Task.Factory.StartNew(AddressOf GetServers)

			Me.Servers = Await t
		Catch ex As Exception
			HandleException(ex, Function(s) s.ErrorLoadingMailServers)
		Finally
			BusyOperations -= 1
			LNS_EndLoading()
		End Try
	End Function


	Public Async Function EditServersAsync() As Task
		If CanEditMailServers = False Then
			Return
		End If

		Dim command = _commands?.GetEditMailServersCommand()
		If command Is Nothing Then
			Return
		End If

		' Reloading happens only when EditServers returns True.
		If command.EditServers() Then
			Await LoadMailServersAsync()
		End If
	End Function
End Class
End Namespace
