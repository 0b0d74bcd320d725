' Lets the user pick contact persons of one customer, and optionally of that customer's partner
' customers, in either single- or multi-select mode. Setting CustomerId starts a background lookup
' of the customer's name. LoadContactPersonsAsync fetches the contacts off the UI thread and wraps
' each one in a Selectable before handing the list to ContactPersons. That setter hooks each
' item's IsSelected change to Contact_IsSelectedChanged, which keeps _selectedEntries up to date.
' The create and edit methods run the quick-edit command first and only reload or refresh data
' when it reports success.
Imports Models.CustomerManagement
Imports ViewModels.CustomerManagement.DataAccess
Imports ViewModels.Services

Namespace CustomerManagement
    Partial Public Class SelectContactPersonViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' The mode decides what CanSaveSelection needs: SingleSelect needs a current contact, and
        ''' MultiSelect needs at least one checked entry.
        ''' </summary>
        Public Enum Modes
            SingleSelect
            MultiSelect
        End Enum

        Private _contactPersons As IEnumerable(Of Selectable(Of Contact))
        Private _selectedContactPerson As Contact
        Private ReadOnly _selectedMode As Modes = Modes.SingleSelect
        Private _customerId As Guid?
        Private _customerName As String
        Private ReadOnly _commands As ICustomerModuleCommandsFactory
        ''' <summary>
        ''' Holds the checked contacts in the order their IsSelected change events arrived; it is
        ''' emptied whenever ContactPersons is replaced.
        ''' </summary>
        Private ReadOnly _selectedEntries As New List(Of Contact)
        Private ReadOnly _services As IServicesFactory
        Private ReadOnly _repository As ICustomerUnitOfWork

        ''' <summary>
        ''' When True, GetContactPersons also loads the contacts of every partner of the customer.
        ''' </summary>
        Private _includePartners As Boolean

        Public Property ContactPersons As IEnumerable(Of Selectable(Of Contact))
            Get
                Return Me._contactPersons
            End Get
            Set
                If Not Object.Equals(Me._contactPersons, Value) Then
                    ' Listeners are detached from the old list before it is dropped, so its items
                    ' can no longer add to or remove from _selectedEntries, which is cleared
                    ' because it held contacts of the old list.
                    Selectable(Of Contact).RemoveChangedListeners(Me._contactPersons, AddressOf Me.Contact_IsSelectedChanged)
                    Me._selectedEntries.Clear()
                    OnPropertyChanged(NameOf(CanSaveSelection))
                    Me._contactPersons = Value
                    OnPropertyChanged(NameOf(ContactPersons))
                    Selectable(Of Contact).AddChangedListeners(Me._contactPersons, AddressOf Me.Contact_IsSelectedChanged)
                    ' The first item becomes the current contact, or Nothing for an empty or
                    ' Nothing list, which also raises the dependent notifications.
                    Me.SelectedContactPerson = Value?.FirstOrDefault?.SelectableObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Runs for every IsSelected change of an item in the current list; unchecking removes the
        ''' first equal contact from _selectedEntries.
        ''' </summary>
        Private Sub Contact_IsSelectedChanged(sender As Selectable(Of Contact))
            If sender.IsSelected Then
                Me._selectedEntries.Add(sender.SelectableObject)
            Else
                Me._selectedEntries.Remove(sender.SelectableObject)
            End If

            OnPropertyChanged(NameOf(CanSaveSelection))
        End Sub

        Public Property SelectedContactPerson As Contact
            Get
                Return Me._selectedContactPerson
            End Get
            Set
                ' The derived properties are raised too, because each of them is computed from
                ' this field.
                If Not Object.Equals(Me._selectedContactPerson, Value) Then
                    Me._selectedContactPerson = Value
                    OnPropertyChanged(NameOf(SelectedContactPerson))
                    OnPropertyChanged(NameOf(IsContactPersonSelected))
                    OnPropertyChanged(NameOf(CanEditContact))
                    OnPropertyChanged(NameOf(CanSaveSelection))
                End If
            End Set
        End Property

        Public ReadOnly Property IsContactPersonSelected As Boolean
            Get
                Return Me._selectedContactPerson IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property SelectedMode As Modes
            Get
                Return Me._selectedMode
            End Get
        End Property

        Public Property CustomerId As Guid?
            Get
                Return Me._customerId
            End Get
            Set
                ' Object.Equals compares the nullable Guid values; a real change starts the
                ' background name lookup, and CustomerName is raised only later, once that lookup
                ' finishes.
                If Not Object.Equals(Me._customerId, Value) Then
                    Me._customerId = Value
                    OnPropertyChanged(NameOf(CustomerId))
                    TryLoadCustomerName()
                End If
            End Set
        End Property

        Public ReadOnly Property CustomerName As String
            Get
                ' Falls back to the localized "no customer" text while no name has been loaded or
                ' the loaded customer has no name.
                Return If(Me._customerName, Me._services?.GetLocalizationService?.NoCustomerAssigned)
            End Get
        End Property

        Public Sub New(repository As ICustomerUnitOfWork, services As IServicesFactory, commands As ICustomerModuleCommandsFactory,
                       includeCustomerPartners As Boolean,
                       Optional mode As Modes = Modes.SingleSelect)

            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))
            If commands Is Nothing Then Throw New ArgumentNullException(NameOf(commands))

            Me._repository = repository
            Me._services = services
            Me._commands = commands
            Me._includePartners = includeCustomerPartners

            ' The mode is fixed for the lifetime of the instance.
            Me._selectedMode = mode
        End Sub

        Public ReadOnly Property CanCreateContact As Boolean
            Get
                ' CreateContactAsync reads _customerId.Value, so creating a contact is allowed
                ' only once a customer id is set.
                Return Me._customerId.HasValue
            End Get
        End Property

        Public ReadOnly Property CanEditContact As Boolean
            Get
                Return Me._selectedContactPerson IsNot Nothing
            End Get
        End Property

        Public Sub ToggleSelected()
            If Me._selectedContactPerson IsNot Nothing Then
                ' The current contact is matched by ContactUID rather than by reference, and First
                ' throws if no item in ContactPersons has that id.
                Dim t = Me._contactPersons.First(Function(x) x.SelectableObject.ContactUID = Me._selectedContactPerson.ContactUID)
                t.IsSelected = Not t.IsSelected
            End If
        End Sub

        Public ReadOnly Property CanSelectCustomer As Boolean
            Get
                Return Me._commands?.GetSelectCustomerCommand IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the live internal list, so callers see later changes to the checked entries.
        ''' </summary>
        Public ReadOnly Property SelectedEntries As IList(Of Models.CustomerManagement.Contact)
            Get
                Return Me._selectedEntries
            End Get
        End Property

        Public ReadOnly Property CanSaveSelection As Boolean
            Get
                ' For example, in MultiSelect with a current contact but zero checked entries the
                ' result is False.
                Return (Me._selectedMode = Modes.SingleSelect AndAlso Me._selectedContactPerson IsNot Nothing) OrElse
                (Me._selectedMode = Modes.MultiSelect AndAlso Me._selectedEntries.Count > 0)
            End Get
        End Property

        Private Function GetContactPersons(customerId As Guid) As IEnumerable(Of Selectable(Of Models.CustomerManagement.Contact))
            Dim t As IEnumerable(Of Guid)
            If Me._includePartners Then
                ' The customer's own id is appended to its partner ids, so a customer with two
                ' partners queries three ids.
                Dim ids = Me._repository.Partners.GetCustomerPartners(customerId).Select(Function(x) x.PartnerUID).ToList
                ids.Add(customerId)
                t = ids
            Else
                t = {customerId}
            End If

            ' Contacts are sorted by SortId, then Nickname; ToList runs the query now, inside the
            ' background task, instead of later when the UI enumerates it.
            Return Me._repository.Contacts.GetCustomerContacts(t). _
        OrderBy(Function(x) x.SortId).
        ThenBy(Function(x) x.Nickname).
        Select(Function(x) New Selectable(Of Models.CustomerManagement.Contact) With {.IsSelected = False, .SelectableObject = x}).
        ToList
        End Function

        ''' <summary>
        ''' An Async Sub cannot be awaited, so every failure is caught here instead of reaching the
        ''' caller.
        ''' </summary>
        Private Async Sub TryLoadCustomerName()
            Dim id = Me._customerId
            Try
                Dim name = Await Task.Factory.StartNew(Function()
                                                           ' The id is read when the load is started, not when
                                                           ' the task runs.
                                                           If Not id.HasValue Then Return Nothing
                                                           Dim customer = Me._repository.ListCustomers.GetCustomer(id.Value)
                                                           Return customer?.Name
                                                       End Function)
                ' If CustomerId changed while the lookup ran, the result is stale and dropped; for
                ' example, setting A and then B keeps A's late answer from overwriting B's name.
                If Not Object.Equals(id, Me._customerId) Then Return
                Me._customerName = name
                OnPropertyChanged(NameOf(CustomerName))
            Catch ex As Exception
                Me._services.GetExceptionHandler?.HandleException(Me._services.GetLocalizationService?.ErrorLoadingContacts, ex, NameOf(TryLoadCustomerName))
            End Try
        End Sub

        Public Async Function CreateContactAsync() As Task
            If Not Me.CanCreateContact Then Return

            ' A missing quick-edit command counts as False, and so does a cancelled edit; in
            ' either case nothing is reloaded.
            If Not If(Me._commands.GetQuickEditContactCommand?.CreateContact(New CreateContactPresets With {.CustomerId = Me._customerId.Value, .Id = Guid.NewGuid}), False) Then
                Return
            End If

            Try
                ' BusyOperations is a counter, and the decrement in Finally keeps it balanced when
                ' operations overlap or fail.
                BusyOperations += 1
                ' Replacing the whole list clears all checked entries and makes the first item the
                ' current contact.
                Me.ContactPersons = Await Task.Run(Function() GetContactPersons(Me._customerId.Value))
            Catch ex As Exception
                Me._services.GetExceptionHandler?.HandleException(Me._services.GetLocalizationService?.ErrorLoadingContacts, ex, NameOf(CreateContactAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Function EditContactAsync() As Task
            If Me._selectedContactPerson Is Nothing Then Return
            ' The contact is captured before awaiting, so a selection change during the edit does
            ' not redirect the refresh.
            Dim contact = Me._selectedContactPerson
            If Not If(Me._commands.GetQuickEditContactCommand?.EditContact(contact.ContactUID), False) Then
                Return
            End If
            Try
                BusyOperations += 1
                Dim freshContact = Await Task.Run(Function() Me._repository.Contacts.GetContact(contact.ContactUID))
                ' Fresh data is copied into the existing instance, so list items and
                ' SelectedEntries that reference it show the update without a reload.
                contact.CopyFrom(freshContact)
            Catch ex As Exception
                Me._services.GetExceptionHandler?.HandleException(Me._services.GetLocalizationService?.ErrorLoadingContacts, ex, NameOf(EditContactAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        Public Async Function SelectCustomerAsync() As Task
            If Not Me.CanSelectCustomer Then Return

            ' A Nothing result means no customer was chosen.
            Dim selected = Me._commands?.GetSelectCustomerCommand?.SelectCustomer
            If selected Is Nothing Then Return

            ' Setting CustomerId starts the name lookup; the assignment repeated in
            ' LoadContactPersonsAsync is then ignored by the Equals check.
            Me.CustomerId = selected.CustomerUID
            Await Me.LoadContactPersonsAsync(Me._customerId.Value)
        End Function

        Public Async Function LoadContactPersonsAsync(customerId As Guid) As Task
            Me.CustomerId = customerId

            Try
                Me.IsBusy = True
                Me.ContactPersons = Await Task.Factory.StartNew(Function() GetContactPersons(customerId))
            Catch exc As Exception
                ' On failure an empty list replaces the old one, so the previous customer's
                ' contacts are not shown and the current contact is cleared.
                Me.ContactPersons = New List(Of Selectable(Of Contact))
                Me._services.GetExceptionHandler?.HandleException(Me._services.GetLocalizationService?.ErrorLoadingContacts, exc, NameOf(LoadContactPersonsAsync))
            Finally
                Me.IsBusy = False
                ' CanCreateContact is raised here because the CustomerId setter does not raise it.
                OnPropertyChanged(NameOf(CanCreateContact))
            End Try
        End Function
    End Class
End Namespace
