' Base for mail list view models: it holds the displayed mails, tracks the selected one and
' batches per-mail property changes for saving. Every mail placed in Mails gets a MailChanged
' handler. Each change is queued under a lock, marked in the local repository and triggers
' auto-save, and the first change starts a background thread. Every 60 seconds that thread takes a
' snapshot of the queue, hands it to the change client and, once the call returns, removes only
' the entries in the snapshot. Derived classes supply the view mode and fill the list through
' SetMails or AddMails, which first apply date groupings.
Imports System.Threading
Imports Models.Mails
Imports Models.Common.Collections
Imports ViewModels.Services
Imports ViewModels.Mails.Messages
Imports ViewModels.Grouping
Imports Models.Grouping

Namespace Mails.List
Public MustInherit Class MailsListViewModelBase
	Inherits AutoSaveViewModelBase
	Implements ISelectedMailChangedMessanger


	Protected _repository As IMailsUnitOfWork
	Protected _commands As IMailsCommandsFactory

	Public MustOverride ReadOnly Property ListViewMode As MailListViewMode


	Public Enum MailListViewMode
		Inbox = 0
		Stored
	End Enum


	Protected Sub New(repository As IMailsUnitOfWork, Optional services As IServicesFactory = Nothing, Optional commands As IMailsCommandsFactory = Nothing)
		_repository = ArgumentNull(repository)
		Me.ServicesFactory = services
		_commands = commands
	End Sub

	''' <summary>
	''' Empty default that derived classes may override.
	''' </summary>
	Public Overridable Sub OutlookItemsDropped()

	End Sub


	Public Event MailsChanged(sender As Object, e As EventArgs)
	Protected Sub OnMailsChanged()
		RaiseEvent MailsChanged(Me, New EventArgs())
	End Sub

	Private _mails As ObservableCollection(Of ListMail)

	Public Property Mails As ObservableCollection(Of ListMail)
		Get
			Return _mails
		End Get
		Set
			If Object.Equals(_mails, Value) = False Then
				' Handlers are removed from the old collection before the swap, so replaced mails
				' stop feeding the change queue.
				RemoveMailChangesListener(_mails)

				_mails = Value

				AddMailChangesListener(Value)

				OnPropertyChanged()
				OnMailsChanged()
				' Replacing the collection selects its first mail, or Nothing when it is null or
				' empty.
				Me.SelectedMail = If(Value Is Nothing, Nothing, Value.FirstOrDefault())
			End If
		End Set
	End Property

	Public Event SelectedMailChanged As ISelectedMailChangedMessanger.SelectedMailChangedEventHandler Implements ISelectedMailChangedMessanger.SelectedMailChanged
	Protected Sub OnSelectedMailChanged(mail As Mail)
		RaiseEvent SelectedMailChanged(Me, mail)
	End Sub

	Private _selectedMail As ListMail
	Public Property SelectedMail As ListMail
		Get
			Return _selectedMail
		End Get
		Set
			If Object.Equals(_selectedMail, Value) = False Then
				_selectedMail = Value
				OnPropertyChanged()
				OnPropertyChanged(NameOf(IsMailSelected))
				OnSelectedMailChanged(Value)
			End If
		End Set
	End Property

	Public ReadOnly Property IsMailSelected As Boolean
		Get
			Return _selectedMail IsNot Nothing
		End Get
	End Property


	Protected Sub SetMails(mails As IEnumerable(Of ListMail))
		' Groupings are set before the collection is built, so the items already carry them when
		' Mails raises its notifications.
		SetMailsGroupings(mails)

		Me.Mails = New ObservableCollection(Of ListMail)(mails)
	End Sub

	Protected Sub AddMails(mails As IEnumerable(Of ListMail))
		If mails Is Nothing Then
			Return
		End If

		SetMailsGroupings(mails)

		' Mails must already be assigned, for example by SetMails. Only the added mails get
		' handlers here, and the selection is left unchanged.
		Me.Mails.AddRange(mails)
		AddMailChangesListener(mails)
		OnMailsChanged()
	End Sub


	Private Sub SetMailsGroupings(mails As IEnumerable(Of ListMail))
		Dim groupService As IGroupService(Of Models.Grouping.IDateGroupable)
		' Grouping is skipped without error when there is no services factory or no date group
		' service.
		groupService = ServicesFactory?.GetGroupingServiceFactory()?.GetDateGroupService()

		If groupService Is Nothing Then
			Return
		End If

		groupService.SetGroupings(mails)
	End Sub

#Region "Mail Changes"
	Private Sub AddMailChangesListener(mails As IEnumerable(Of ListMail))
		If mails Is Nothing OrElse mails.Any() = False Then
			Return
		End If
		' Each ListMail is treated as a MailChangedNotifier to reach its MailChanged event.
		For Each changedNotifier As MailChangedNotifier In mails
			AddHandler changedNotifier.MailChanged, AddressOf HandleMailChanged
		Next
	End Sub

	Private Sub RemoveMailChangesListener(mails As IEnumerable(Of ListMail))
		If mails Is Nothing OrElse mails.Any() = False Then
			Return
		End If
		For Each changedNotifier As MailChangedNotifier In mails
			RemoveHandler changedNotifier.MailChanged, AddressOf HandleMailChanged
		Next
	End Sub

	''' <summary>
	''' Maps each mail to its pending changed properties in the order they arrive. Both the change
	''' handlers and the save thread use it, so every access goes through _changedMailsLock.
	''' </summary>
	Private _changedMails As Dictionary(Of MailBase, IList(Of ChangableMailProperty)) = New Dictionary(Of MailBase, IList(Of ChangableMailProperty))
	Private ReadOnly _changedMailsLock As New Object()
	Private Sub HandleMailChanged(sender As Object, e As NotifyMailChangedEventArgs)
		SyncLock _changedMailsLock
			' Repeated changes of the same property are kept as duplicate entries.
			If _changedMails.ContainsKey(e.Mail) Then
				_changedMails.Item(e.Mail).Add(e.ChangedProperty)
			Else
				_changedMails.Add(e.Mail, New List(Of ChangableMailProperty) From {e.ChangedProperty})
			End If
		End SyncLock
		StartSaveChangedMailsLoopIfNecessary()
		_repository.LocalMails.MarkAsChanged(e.Mail)
		Me.HasChanges = True
		OnSaveChanges()
	End Sub

	Private _chancelSaveChangedMailsThread As Boolean = False
	Private _saveChangedMailsThread As Thread
	Public Sub StartSaveChangedMailsLoopIfNecessary()
		' Only one save thread is started per instance; later calls return once the field is set.
		If _saveChangedMailsThread IsNot Nothing Then
			Return
		End If
		_saveChangedMailsThread = New Thread(AddressOf SaveChangedMailsLoop) With {.IsBackground = True, .Priority = ThreadPriority.Normal, .Name = "SaveChangedMailsThread"}
		_saveChangedMailsThread.Start()
	End Sub

	Public Sub StopSaveChangedMailsLoop()
		' The flag is checked only at the start of each pass, so the thread may sleep for up to 60
		' seconds before it ends.
		_chancelSaveChangedMailsThread = True
	End Sub

	Public Sub SaveChangedMailsLoop()
		Dim changeClient As IChangeClient = _commands?.GetChangeClient()

		' Without a change client the thread ends at once, and queued changes stay in
		' _changedMails.
		If changeClient Is Nothing Then
			Return
		End If

		Do Until _chancelSaveChangedMailsThread
			Dim pending As List(Of KeyValuePair(Of MailBase, IEnumerable(Of ChangableMailProperty)))
			SyncLock _changedMailsLock
				' Each property list is copied, so changes added later by HandleMailChanged do not
				' alter what is sent.
				pending = _changedMails.Select(Function(c) New KeyValuePair(Of MailBase, IEnumerable(Of ChangableMailProperty))(c.Key, c.Value.ToList())).ToList()
			End SyncLock

			If pending.Count > 0 Then
				Try
					' ToList takes a snapshot of the pending changes; the saved changes are removed
					' only after TakeOnMailChanges returns, so a failing call leaves the changes
					' for the next pass.
					changeClient.TakeOnMailChanges(pending)
					SyncLock _changedMailsLock
						For Each saved As KeyValuePair(Of MailBase, IEnumerable(Of ChangableMailProperty)) In pending
							Dim properties As IList(Of ChangableMailProperty) = _changedMails.Item(saved.Key)
							' As many entries are removed from the front as were sent. For
							' example, if [Subject, Read] was sent and the list is now [Subject,
							' Read, Flag], two removals leave [Flag] and the key stays.
							For i As Integer = 1 To saved.Value.Count()
								properties.RemoveAt(0)
							Next
							If properties.Count = 0 Then
								_changedMails.Remove(saved.Key)
							End If
						Next
					End SyncLock
				Catch ex As Exception

				End Try
			End If

			' Queued changes can wait up to one minute before they are handed on.
			Thread.Sleep(60000)

		Loop
	End Sub

#End Region

End Class
End Namespace
