' Shows the mail selected elsewhere and lets the user store it through a nested store-detail view
' model. The constructor gets that store detail from the factory, registers itself as its listener
' and subscribes to the selected-mail messenger. Each new selection sets Mail, which re-announces
' every derived display property. It then asks the store detail asynchronously to load its own
' record for that mail. IsMailStored and CanStoreMail combine the state of both objects, so they
' are re-announced after that lookup and after StoreMail. StoreMail inserts the mail, expands the
' store panel and raises MailStored for subscribers.
Imports ViewModels.Mails
Imports ViewModels.Mails.Messages

Namespace Mails.Detail
	Public Class MailDetailViewModel
		Inherits AutoSaveViewModelBase
		Implements IMailStoredMessanger

		Private _StoreDetail As StoreMailDetailViewModel
		Public ReadOnly Property StoreDetail As StoreMailDetailViewModel
			Get
				Return Me._StoreDetail
			End Get
		End Property

		Private _repository As Models.Mails.IMailsUnitOfWork
		Private _mail As Models.Mails.MailBase
		Public Sub New(ByVal repository As Models.Mails.IMailsUnitOfWork, ByVal viewmodelsFactory As IMailsViewModelsFactory, ByVal selectedMailChangedMessanger As Messages.ISelectedMailChangedMessanger, Optional ByVal commands As IMailsCommandsFactory = Nothing)
			' ArgumentNull returns the checked argument, as its use on the subscription line below
			' shows, so the check and the use happen in one expression.
			Me.ArgumentNull(viewmodelsFactory, Nothing, ".ctor")
			Me._StoreDetail = viewmodelsFactory.GetStoreMailDetailViewModel()

			Me.StoreDetail.AddListener(Me)
			AddHandler Me.ArgumentNull(selectedMailChangedMessanger, Nothing, ".ctor").SelectedMailChanged, AddressOf HandleSelectedMailChanged
		End Sub

		Private Sub HandleSelectedMailChanged(sender As Object, item As Models.Mails.Mail)
			' Mail is set first so the display properties update at once, before the slower store
			' lookup finishes.
			Me.Mail = item
			Me.SetStoreDetail(item)
		End Sub

		Public Property Mail As Models.Mails.MailBase
			Get
				Return Me._mail
			End Get
			Set(value As Models.Mails.MailBase)
				If Not Object.Equals(Me._mail, value) Then
					Me._mail = value
					Me.OnPropertyChanged("Mail")
					Me.OnPropertyChanged("IsMailSelected")
					Me.OnPropertyChanged("Day")
					Me.OnPropertyChanged("Sender")
					Me.OnPropertyChanged("Receivers")
					Me.OnPropertyChanged("CarbonCopy")
					Me.OnPropertyChanged("HasCarbonCopyReceivers")
					Me.OnPropertyChanged("Subject")
					Me.OnPropertyChanged("HtmlBody")
				End If
			End Set
		End Property

		Public ReadOnly Property IsMailSelected As Boolean
			Get
				Return Me._mail IsNot Nothing
			End Get
		End Property

		Public ReadOnly Property Day As Date
			Get
				' With no mail selected, Day falls back to today's date.
				Return If(Me._mail?.Date, Date.Today)
			End Get
		End Property

		Public ReadOnly Property Sender As String
			Get
				Return Me._mail?.Sender
			End Get
		End Property

		Public ReadOnly Property Receivers As IEnumerable(Of String)
			Get
				Return Me._mail?.Receivers
			End Get
		End Property

		Public ReadOnly Property CarbonCopy As IEnumerable(Of String)
			Get
				Return Me._mail?.CarbonCopy
			End Get
		End Property

		Public ReadOnly Property HasCarbonCopyReceivers As Boolean
			Get
				' A missing mail or list becomes an empty array. One CC address therefore gives
				' True, while no addresses or no mail gives False.
				Return If(Me._mail?.CarbonCopy, New String() {}).Count() > 0
			End Get
		End Property

		Public ReadOnly Property Subject As String
			Get
				Return Me._mail?.Subject
			End Get
		End Property

		Public ReadOnly Property HtmlBody As String
			Get
				Return Me._mail?.HTMLBody
			End Get
		End Property

		Public ReadOnly Property IsMailStored As Boolean
			Get
				' Both objects must have a mail, and the store detail's mail is set by
				' TrySetMailAsync or InsertMail.
				Return Me.IsMailSelected AndAlso Me.StoreDetail.IsMailSelected
			End Get
		End Property

		Public ReadOnly Property CanStoreMail As Boolean
			Get
				Return Not Me.IsMailStored AndAlso Me.IsMailSelected
			End Get
		End Property

		Private _isStoreDetailExpand As Boolean
		Public Property IsStoreDetailExpand As Boolean
			Get
				Return Me._isStoreDetailExpand
			End Get
			Set(value As Boolean)
				If Me._isStoreDetailExpand <> value Then
					Me._isStoreDetailExpand = value
					Me.OnPropertyChanged("IsStoreDetailExpand")
				End If
			End Set
		End Property


#Region "Events"
		Public Event MailStored As Messages.IMailStoredMessanger.MailStoredEventHandler Implements Messages.IMailStoredMessanger.MailStored

		Private Sub OnMailStored(mail As Models.Mails.MailBase)
			RaiseEvent MailStored(Me, mail)
		End Sub
#End Region


		Public Sub StoreMail()
			If Me.CanStoreMail Then
				' NotSet and Guid.Empty insert the mail with no link type and no linked id.
				Me.StoreDetail.InsertMail(Me._mail, HumanResourcesEnums.MailLinkTypen.NotSet, Guid.Empty)
				Me.IsStoreDetailExpand = True
				Me.OnPropertyChanged("IsMailStored")
				Me.OnPropertyChanged("CanStoreMail")
				' Subscribers are notified only after the property changes, so they see the
				' updated state.
				Me.OnMailStored(Me._mail)
			End If
		End Sub

		''' <summary>
		''' As an Async Sub it returns to the caller at the first Await. The two notifications run
		''' only after the lookup completes, and exceptions from it are not passed back to
		''' HandleSelectedMailChanged.
		''' </summary>
		Private Async Sub SetStoreDetail(ByVal mail As Models.Mails.MailBase)
			Await Me.StoreDetail.TrySetMailAsync(mail)
			Me.OnPropertyChanged("IsMailStored")
			Me.OnPropertyChanged("CanStoreMail")
		End Sub
	End Class
End Namespace
