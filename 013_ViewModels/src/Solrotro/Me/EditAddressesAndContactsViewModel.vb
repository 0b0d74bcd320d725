' Edits one employee's personal details plus that employee's contacts and addresses.
' InitializeAsync gets an employment id from the environment provider. LoadEmploymentData then
' reads the employee, contacts and addresses inside a StartNew task and assigns them to Employee,
' Contacts and Addresses, each of which raises notifications and picks a selection. Every wrapper
' property writes into the current model object, marks it in the matching part of the unit of work
' and sets HasChanges. Create, remove and copy operations change the unit of work and the
' observable collection together, and SaveData or SaveDataAsync commits contacts and then
' addresses. UpdateActions re-raises the Can* flags whenever the employee or a selection changes.
Imports System.Threading.Tasks
Imports HumanResources
Imports HumanResourcesEnums
Imports MainApplicationTools
Imports Models.Administration.Employment
Imports Models.Common
Imports Models.EmployeesAdministration.Employee
Imports ViewModels.Services

Namespace Solrotro.Me

    Partial Public Class EditAddressesAndContactsViewModel
        Inherits ViewModelBase

#Region " Data backings "

        ''' <summary>
        ''' Unit of work with three parts: EditEmployee, EditEmployeeContacts and
        ''' EditEmployeeAddresses. Every load, change mark, add, delete, default switch and save
        ''' goes through it, and the constructor refuses Nothing for it.
        ''' </summary>
        Private _repository As IAddressesAndContactsUnitOfWork
        ''' <summary>
        ''' Optional services. Each use goes through ?. so when it is Nothing, display names,
        ''' localized texts and new-item presets come out as Nothing. Exceptions are still caught by
        ''' the Catch blocks but nothing further happens with them.
        ''' </summary>
        Private _services As IServicesFactory

#End Region

#Region " Constructor "

        ''' <summary>
        ''' The five pick lists are built once here and never rebuilt. The name lambdas capture the
        ''' services parameter, which holds the same reference as _services.
        ''' </summary>
        Public Sub New(repository As IAddressesAndContactsUnitOfWork, Optional services As IServicesFactory = Nothing)
            If repository Is Nothing Then
                Throw New ArgumentNullException(NameOf(repository))
            End If

            _repository = repository
            _services = services

            ' The lambda yields the display name for one enum value; without services or an
            ' enum-name service it yields Nothing for that name.
            _Genders = NameValuePair(Of Geschlecht).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _ContactTypes = NameValuePair(Of KontaktTypen).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _VisibilityLevels = NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _CountryCodes = NameValuePair(Of Ländercodes).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _Salutations = NameValuePair(Of AnredeEnum).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
        End Sub

#End Region

#Region " Master data support "

        ''' <summary>
        ''' The pick-list properties have no setters, so bindings keep the instance created in the
        ''' constructor for the lifetime of the view model.
        ''' </summary>
        Private _Genders As IEnumerable(Of NameValuePair(Of Geschlecht))
        Public ReadOnly Property Genders As IEnumerable(Of NameValuePair(Of Geschlecht))
            Get
                Return _Genders
            End Get
        End Property

        Private _ContactTypes As IEnumerable(Of NameValuePair(Of KontaktTypen))
        Public ReadOnly Property ContactTypes As IEnumerable(Of NameValuePair(Of KontaktTypen))
            Get
                Return _ContactTypes
            End Get
        End Property

        Private _VisibilityLevels As IEnumerable(Of NameValuePair(Of Sichtbarkeitslevel))
        Public ReadOnly Property VisibilityLevels As IEnumerable(Of NameValuePair(Of Sichtbarkeitslevel))
            Get
                Return _VisibilityLevels
            End Get
        End Property

        Private _CountryCodes As IEnumerable(Of NameValuePair(Of Ländercodes))
        Public ReadOnly Property CountryCodes As IEnumerable(Of NameValuePair(Of Ländercodes))
            Get
                Return _CountryCodes
            End Get
        End Property

        Private _Salutations As IEnumerable(Of NameValuePair(Of AnredeEnum))
        Public ReadOnly Property Salutations As IEnumerable(Of NameValuePair(Of AnredeEnum))
            Get
                Return _Salutations
            End Get
        End Property

#End Region

#Region " Employee "

        ''' <summary>
        ''' Nothing until LoadEmploymentData finds an employee. IsEmployeeSet, all personal-data
        ''' wrappers and CanCreateContact/CanCreateAddress depend on it, and
        ''' GetNewContact/GetNewAddress read its EmployeeUID.
        ''' </summary>
        Private _employee As Employee

        ''' <summary>
        ''' Assigning a different employee raises notifications for every personal-data wrapper so
        ''' bound fields re-read from the new object, then UpdateActions re-evaluates the creation
        ''' flags. The assignment itself marks nothing as changed and leaves HasChanges alone.
        ''' </summary>
        Public Property Employee As Employee
            Get
                Return _employee
            End Get
            Set(value As Employee)
                ' Object.Equals, so assigning the instance already held is a no-op with no
                ' notifications.
                If Not Equals(_employee, value) Then
                    _employee = value

                    OnPropertyChanged(NameOf(Employee))
                    OnPropertyChanged(NameOf(IsEmployeeSet))
                    OnPropertyChanged(NameOf(FirstName))
                    OnPropertyChanged(NameOf(FamilyName))
                    OnPropertyChanged(NameOf(Nickname))
                    OnPropertyChanged(NameOf(DateOfBirth))
                    OnPropertyChanged(NameOf(Gender))
                    OnPropertyChanged(NameOf(Salutation))

                    UpdateActions()
                End If
            End Set
        End Property

        Public ReadOnly Property IsEmployeeSet As Boolean
            Get
                Return _employee IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Pattern shared by every wrapper below: the getter yields Nothing without a model object.
        ''' The setter does nothing when there is no object or the value is unchanged; otherwise it
        ''' writes through and calls the change helper, which picks up the setter's property name.
        ''' </summary>
        Public Property FirstName As String
            Get
                Return _employee?.FirstName
            End Get
            Set(value As String)
                If IsEmployeeSet AndAlso Not Equals(_employee.FirstName, value) Then
                    _employee.FirstName = value
                    OnEmployeeChanged()
                End If
            End Set
        End Property

        Public Property FamilyName As String
            Get
                Return _employee?.FamilyName
            End Get
            Set(value As String)
                If IsEmployeeSet AndAlso Not Equals(_employee.FamilyName, value) Then
                    _employee.FamilyName = value
                    OnEmployeeChanged()
                End If
            End Set
        End Property

        Public Property Nickname As String
            Get
                Return _employee?.Nickname
            End Get
            Set(value As String)
                If IsEmployeeSet AndAlso Not Equals(_employee.Nickname, value) Then
                    _employee.Nickname = value
                    OnEmployeeChanged()
                End If
            End Set
        End Property

        Public Property DateOfBirth As Date?
            Get
                Return _employee?.DateOfBirth
            End Get
            Set(value As Date?)
                ' Equals on the boxed nullable dates treats two Nothing values as equal, so
                ' clearing an already empty date neither marks the employee nor sets HasChanges.
                If IsEmployeeSet AndAlso Not Equals(_employee.DateOfBirth, value) Then
                    _employee.DateOfBirth = value
                    OnEmployeeChanged()
                End If
            End Set
        End Property

        Public Property Gender As Geschlecht
            Get
                ' The enum is not nullable, so without an employee the getter reports
                ' Geschlecht.Männlich. The setter ignores writes in that state, so this fallback
                ' is never stored.
                Return If(_employee?.Gender, Geschlecht.Männlich)
            End Get
            Set(value As Geschlecht)
                If IsEmployeeSet AndAlso Not Equals(_employee.Gender, value) Then
                    _employee.Gender = value
                    OnEmployeeChanged()
                End If
            End Set
        End Property

        Public Property Salutation As AnredeEnum
            Get
                ' Same fallback scheme as Gender: AnredeEnum.nicht_definiert is shown while no
                ' employee is loaded and cannot be written back.
                Return If(_employee?.Salutation, AnredeEnum.nicht_definiert)
            End Get
            Set(value As AnredeEnum)
                If IsEmployeeSet AndAlso _employee.Salutation <> value Then
                    _employee.Salutation = value
                    OnEmployeeChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName fills propertyName with the calling setter's name; for example, the
        ''' FirstName setter raises PropertyChanged("FirstName") here. The employee is marked in
        ''' EditEmployee before HasChanges is set and the notification is raised.
        ''' </summary>
        Private Sub OnEmployeeChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            If IsEmployeeSet Then
                _repository.EditEmployee.MarkAsChanged(_employee)
                HasChanges = True
                OnPropertyChanged(propertyName)
            End If
        End Sub

#End Region

#Region " Changes of List Item Collections "

        ''' <summary>
        ''' Raised when Contacts or Addresses is replaced and once more after a successful load, so
        ''' one load raises it three times. Single adds and removes through the create, remove and
        ''' copy methods do not raise it.
        ''' </summary>
        Public Event ItemsChanged(sender As Object, e As EventArgs)

        Private Sub OnItemsChanged()
            RaiseEvent ItemsChanged(Me, New EventArgs)
        End Sub

#End Region

#Region " Contacts "

        ''' <summary>
        ''' Starts as an empty collection rather than Nothing, so CreateContact and the copy method
        ''' can add to it before any load.
        ''' </summary>
        Private _contacts As New ObjectModel.ObservableCollection(Of Contact)
        Public Property Contacts As ObjectModel.ObservableCollection(Of Contact)
            Get
                Return _contacts
            End Get
            Set(value As ObjectModel.ObservableCollection(Of Contact))
                ' Reference comparison: only a different collection instance triggers reselection,
                ' focus and ItemsChanged. LoadEmploymentData always passes a new instance.
                If Not Equals(_contacts, value) Then
                    _contacts = value

                    OnPropertyChanged(NameOf(Contacts))

                    ' Guarding Nothing matters because calling FirstOrDefault on Nothing would
                    ' throw ArgumentNullException. An empty collection yields a Nothing selection,
                    ' which clears the detail fields.
                    SelectedContact = If(value Is Nothing, Nothing, value.FirstOrDefault)

                    ' Runs after the selection is assigned, so the focus request carries the newly
                    ' selected contact and not the previous one.
                    OnFocusItemChanged(NameOf(Contacts), _selectedContact)

                    OnItemsChanged()
                End If
            End Set
        End Property

        Private _selectedContact As Contact
        ''' <summary>
        ''' Changing the selection raises notifications for every Contact* wrapper so the detail
        ''' editor re-reads from the new contact. UpdateActions follows because CanRemoveContact and
        ''' CanSetContactAsDefault depend on the selection.
        ''' </summary>
        Public Property SelectedContact As Contact
            Get
                Return _selectedContact
            End Get
            Set(value As Contact)
                If Not Equals(_selectedContact, value) Then
                    _selectedContact = value

                    OnPropertyChanged(NameOf(SelectedContact))
                    OnPropertyChanged(NameOf(IsContactSelected))
                    OnPropertyChanged(NameOf(ContactDescription))
                    OnPropertyChanged(NameOf(ContactValue))
                    OnPropertyChanged(NameOf(ContactTyp))
                    OnPropertyChanged(NameOf(ContactValidFrom))
                    OnPropertyChanged(NameOf(ContactValidUntil))
                    OnPropertyChanged(NameOf(ContactVisibility))

                    UpdateActions()
                End If
            End Set
        End Property

        Public ReadOnly Property IsContactSelected As Boolean
            Get
                Return _selectedContact IsNot Nothing
            End Get
        End Property

        <ListContent(NameOf(Contacts))>
        Public Property ContactDescription As String
            Get
                Return _selectedContact?.Description
            End Get
            Set(value As String)
                If IsContactSelected AndAlso Not Equals(_selectedContact.Description, value) Then
                    _selectedContact.Description = value
                    OnContactChanged()
                End If
            End Set
        End Property

        <ListContent(NameOf(Contacts))>
        Public Property ContactValue As String
            Get
                Return _selectedContact?.Value
            End Get
            Set(value As String)
                If IsContactSelected AndAlso Not Equals(_selectedContact.Value, value) Then
                    _selectedContact.Value = value
                    OnContactChanged()
                End If
            End Set
        End Property

        Public Property ContactTyp As KontaktTypen
            Get
                ' Without a selection the type reads as KontaktTypen.Sonstige, which is also the
                ' type GetNewContact assigns.
                Return If(_selectedContact?.Type, KontaktTypen.Sonstige)
            End Get
            Set(value As KontaktTypen)
                If IsContactSelected AndAlso value <> _selectedContact.Type Then
                    _selectedContact.Type = value
                    OnContactChanged()
                End If
            End Set
        End Property

        Public Property ContactValidFrom As Date?
            Get
                Return _selectedContact?.ValidFrom
            End Get
            Set(value As Date?)
                If IsContactSelected AndAlso Not Equals(_selectedContact.ValidFrom, value) Then
                    _selectedContact.ValidFrom = value
                    OnContactChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clears through the property setter so change marking and HasChanges apply. Nothing
        ''' happens when the date is already empty or no contact is selected.
        ''' </summary>
        Public Sub RemoveContactValidFrom()
            ContactValidFrom = Nothing
        End Sub

        Public Property ContactValidUntil As Date?
            Get
                Return _selectedContact?.ValidUntil
            End Get
            Set(value As Date?)
                If IsContactSelected AndAlso Not Equals(_selectedContact.ValidUntil, value) Then
                    _selectedContact.ValidUntil = value
                    OnContactChanged()
                End If
            End Set
        End Property

        Public Sub RemoveContactValidUntil()
            ContactValidUntil = Nothing
        End Sub

        Public Property ContactVisibility As Sichtbarkeitslevel
            Get
                ' Without a selection the visibility reads as Sichtbarkeitslevel.sichtbar, the
                ' same level new contacts and addresses receive.
                Return If(_selectedContact?.VisibilityLevel, Sichtbarkeitslevel.sichtbar)
            End Get
            Set(value As Sichtbarkeitslevel)
                If IsContactSelected AndAlso _selectedContact.VisibilityLevel <> value Then
                    _selectedContact.VisibilityLevel = value
                    OnContactChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Plain auto-property with no change notification. It is set only by OnContactChanged and
        ''' cleared only by SaveData, so address edits, employee edits and contact add/remove leave
        ''' it untouched.
        ''' </summary>
        Public Property ChangesMade As Boolean

        ''' <summary>
        ''' Same flow as OnEmployeeChanged, but it marks the selected contact in
        ''' EditEmployeeContacts and also sets ChangesMade.
        ''' </summary>
        Private Sub OnContactChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            If IsContactSelected Then
                _repository.EditEmployeeContacts.MarkAsChanged(_selectedContact)
                HasChanges = True
                ChangesMade = True
                OnPropertyChanged(propertyName)
            End If
        End Sub

#End Region

#Region " Addresses "

        ''' <summary>
        ''' Starts empty, so CreateAddress and the copy method can add before any load.
        ''' </summary>
        Private _addresses As New ObjectModel.ObservableCollection(Of Address)
        Public Property Addresses As ObjectModel.ObservableCollection(Of Address)
            Get
                Return _addresses
            End Get
            Set(value As ObjectModel.ObservableCollection(Of Address))
                If Not Equals(_addresses, value) Then
                    _addresses = value

                    OnPropertyChanged(NameOf(Addresses))

                    ' Same reselection rule as Contacts: Nothing or empty gives no selection,
                    ' otherwise the first address becomes selected before the focus call reads
                    ' _selectedAddress.
                    SelectedAddress = If(value Is Nothing, Nothing, value.FirstOrDefault)

                    OnFocusItemChanged(NameOf(Addresses), _selectedAddress)

                    OnItemsChanged()
                End If
            End Set
        End Property

        Private _selectedAddress As Address
        ''' <summary>
        ''' Re-raises every Address* wrapper, including AddressCountry, so all detail fields follow
        ''' the new selection, then refreshes the address action flags.
        ''' </summary>
        Public Property SelectedAddress As Address
            Get
                Return _selectedAddress
            End Get
            Set(value As Address)
                If Not Equals(_selectedAddress, value) Then
                    _selectedAddress = value

                    OnPropertyChanged(NameOf(SelectedAddress))
                    OnPropertyChanged(NameOf(IsAddressSelected))
                    OnPropertyChanged(NameOf(AddressStreet))
                    OnPropertyChanged(NameOf(AddressSupplement))
                    OnPropertyChanged(NameOf(AddressPostcode))
                    OnPropertyChanged(NameOf(AddressTown))
                    OnPropertyChanged(NameOf(AddressCountryCode))
                    OnPropertyChanged(NameOf(AddressValidFrom))
                    OnPropertyChanged(NameOf(AddressValidUntil))
                    OnPropertyChanged(NameOf(AddressVisibility))
                    OnPropertyChanged(NameOf(AddressCountry))

                    UpdateActions()
                End If
            End Set
        End Property

        Public ReadOnly Property IsAddressSelected As Boolean
            Get
                Return _selectedAddress IsNot Nothing
            End Get
        End Property

        <ListContent(NameOf(Addresses))>
        Public Property AddressStreet As String
            Get
                Return _selectedAddress?.Street
            End Get
            Set(value As String)
                If IsAddressSelected AndAlso Not Equals(_selectedAddress.Street, value) Then
                    _selectedAddress.Street = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        <ListContent(NameOf(Addresses))>
        Public Property AddressSupplement As String
            Get
                Return _selectedAddress?.Supplement
            End Get
            Set(value As String)
                If IsAddressSelected AndAlso Not Equals(_selectedAddress.Supplement, value) Then
                    _selectedAddress.Supplement = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        <ListContent(NameOf(Addresses))>
        Public Property AddressPostcode As String
            Get
                Return _selectedAddress?.ZIP
            End Get
            Set(value As String)
                If IsAddressSelected AndAlso Not Equals(_selectedAddress.ZIP, value) Then
                    _selectedAddress.ZIP = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        <ListContent(NameOf(Addresses))>
        Public Property AddressTown As String
            Get
                Return _selectedAddress?.Town
            End Get
            Set(value As String)
                If IsAddressSelected AndAlso Not Equals(_selectedAddress.Town, value) Then
                    _selectedAddress.Town = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        Public Property AddressCountryCode As Ländercodes
            Get
                ' Without a selection the code reads as Ländercodes.Zzz. This differs from
                ' Ländercodes.AAA, which GetNewAddress assigns.
                Return If(_selectedAddress?.CountryCode, Ländercodes.Zzz)
            End Get
            Set(value As Ländercodes)
                ' Changing the code does not update the AddressCountry text; after creation the
                ' two properties change independently.
                If IsAddressSelected AndAlso _selectedAddress.CountryCode <> value Then
                    _selectedAddress.CountryCode = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        Public Property AddressValidFrom As Date?
            Get
                Return _selectedAddress?.ValidFrom
            End Get
            Set(value As Date?)
                If IsAddressSelected AndAlso Not Equals(_selectedAddress.ValidFrom, value) Then
                    _selectedAddress.ValidFrom = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clears through the setter so the address is marked changed. Nothing happens without a
        ''' selection or when the date is already Nothing.
        ''' </summary>
        Public Sub RemoveAddressValidFrom()
            AddressValidFrom = Nothing
        End Sub

        Public Property AddressValidUntil As Date?
            Get
                Return _selectedAddress?.ValidUntil
            End Get
            Set(value As Date?)
                If IsAddressSelected AndAlso Not Equals(_selectedAddress.ValidUntil, value) Then
                    _selectedAddress.ValidUntil = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same as RemoveAddressValidFrom, for the end date.
        ''' </summary>
        Public Sub RemoveAddressValidUntil()
            AddressValidUntil = Nothing
        End Sub

        Public Property AddressVisibility As Sichtbarkeitslevel
            Get
                Return If(_selectedAddress?.VisibilityLevel, Sichtbarkeitslevel.sichtbar)
            End Get
            Set(value As Sichtbarkeitslevel)
                If IsAddressSelected AndAlso _selectedAddress.VisibilityLevel <> value Then
                    _selectedAddress.VisibilityLevel = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Free text held separately from AddressCountryCode. Only GetNewAddress fills it from the
        ''' code, using the enum-name service.
        ''' </summary>
        Public Property AddressCountry As String
            Get
                Return _selectedAddress?.Country
            End Get
            Set(value As String)
                If IsAddressSelected AndAlso Not Equals(_selectedAddress.Country, value) Then
                    _selectedAddress.Country = value
                    OnAddressChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName yields the wrapper's name. The address is marked in
        ''' EditEmployeeAddresses and HasChanges is set, but ChangesMade is not.
        ''' </summary>
        Private Sub OnAddressChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            If IsAddressSelected Then
                _repository.EditEmployeeAddresses.MarkAsChanged(_selectedAddress)
                HasChanges = True
                OnPropertyChanged(propertyName)
            End If
        End Sub

#End Region

#Region " Saving Data "

        ''' <summary>
        ''' Runs both saves on the caller's thread. If the contact save succeeds and the address
        ''' save throws, the contacts stay saved, the exception reaches the handler, and HasChanges
        ''' and ChangesMade stay True.
        ''' </summary>
        Public Sub SaveData()
            Try
                ' BusyOperations is a counter, so overlapping operations keep it above zero until
                ' each has finished. The Finally decrement keeps it balanced on failure too.
                BusyOperations += 1
                _repository.EditEmployeeContacts.SaveChanges()
                _repository.EditEmployeeAddresses.SaveChanges()
                HasChanges = False
                ChangesMade = False
            Catch ex As Exception

                ' The localized message and the handler are both optional. Without services the
                ' exception is caught and goes no further.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSavingData, ex, NameOf(SaveData))

            Finally
                BusyOperations -= 1
            End Try
        End Sub

        ''' <summary>
        ''' Raises the six Can* flags, which are computed on read from IsEmployeeSet, the selections
        ''' and IsStandard. It must run after any of those change, or command states go stale.
        ''' </summary>
        Private Sub UpdateActions()
            OnPropertyChanged(NameOf(CanCreateContact))
            OnPropertyChanged(NameOf(CanRemoveContact))
            OnPropertyChanged(NameOf(CanSetContactAsDefault))
            OnPropertyChanged(NameOf(CanCreateAddress))
            OnPropertyChanged(NameOf(CanRemoveAddress))
            OnPropertyChanged(NameOf(CanSetAddressAsDefault))
        End Sub

#End Region

#Region " Copying Data from Employment "

        ''' <summary>
        ''' Copies the employee's own address fields and up to three phone numbers into the address
        ''' and contact lists. Each item is added only when an equal one is not already present, and
        ''' each new item is registered in the unit of work.
        ''' </summary>
        Public Sub CopyAddressesAndContactsFromEmploymentData()
            ' GetNewAddress and GetNewContact dereference _employee, so nothing can be created
            ' without it.
            If _employee Is Nothing Then Exit Sub

            ' All three fields must match with VB string =. For example, an existing address with
            ' the same Street and Town but Zip "124" against the employee's Zip "123" does not
            ' match, so a new address is added.
            If _addresses.FirstOrDefault(Function(s) s.Street = _employee.Street AndAlso
                                                     s.Town = _employee.Town AndAlso
                                                     s.ZIP = _employee.Zip) Is Nothing Then
                Dim adr = GetNewAddress()
                adr.Street = _employee.Street
                adr.Town = _employee.Town
                adr.ZIP = _employee.Zip

                _repository.EditEmployeeAddresses.Add(adr)
                _addresses.Add(adr)
                HasChanges = True

                ' The new address becomes the selection, which notifies its fields and refreshes
                ' the action flags before the focus request names it.
                SelectedAddress = adr
                OnFocusItemChanged(NameOf(Addresses), adr)
            End If

            ' Blank or whitespace-only numbers are skipped. Duplicates among the three fields are
            ' kept here but filtered in the loop.
            Dim phones As New List(Of String)
            If Not String.IsNullOrWhiteSpace(_employee?.Telephone) Then
                phones.Add(_employee.Telephone)
            End If
            If Not String.IsNullOrWhiteSpace(_employee?.Telephone2) Then
                phones.Add(_employee.Telephone2)
            End If
            If Not String.IsNullOrWhiteSpace(_employee?.Telephone3) Then
                phones.Add(_employee.Telephone3)
            End If

            For Each phone In phones
                Dim v = phone

                ' Matches on Value alone, whatever the contact's type. If Telephone and Telephone2
                ' hold the same number, the first pass adds a contact and the second pass finds it
                ' in _contacts and skips it.
                If _contacts.FirstOrDefault(Function(s) s.Value = v) Is Nothing Then
                    Dim con = GetNewContact()
                    con.Value = v

                    _repository.EditEmployeeContacts.Add(con)
                    _contacts.Add(con)
                    HasChanges = True

                    ' Each added contact becomes the selection, so after the loop the last newly
                    ' added number is selected and focused.
                    SelectedContact = con
                    OnFocusItemChanged(NameOf(Contacts), con)
                End If
            Next
        End Sub

#End Region

#Region " Operations - Contacts "

        ''' <summary>
        ''' Creation needs only a loaded employee, because new items take their EmployeeUID from it.
        ''' </summary>
        Public ReadOnly Property CanCreateContact As Boolean
            Get
                Return IsEmployeeSet
            End Get
        End Property

        Public ReadOnly Property CanRemoveContact As Boolean
            Get
                Return IsContactSelected
            End Get
        End Property

        ''' <summary>
        ''' False when nothing is selected or the selected contact is already standard, so the
        ''' command is disabled for the current default.
        ''' </summary>
        Public ReadOnly Property CanSetContactAsDefault As Boolean
            Get
                Return IsContactSelected AndAlso
                       Not _selectedContact.IsStandard
            End Get
        End Property

        ''' <summary>
        ''' The contact is added to the unit of work before the observable list, then selected and
        ''' focused. If the check fails, nothing happens and no error is reported.
        ''' </summary>
        Public Sub CreateContact()
            Try
                If CanCreateContact Then
                    Dim cnt = GetNewContact()

                    _repository.EditEmployeeContacts.Add(cnt)
                    _contacts.Add(cnt)
                    HasChanges = True

                    SelectedContact = cnt
                    OnFocusItemChanged(NameOf(Contacts), cnt)
                End If
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorCreatingContact, ex, NameOf(CreateContact))

            End Try
        End Sub

        ''' <summary>
        ''' Builds an unsaved contact with a fresh ContactUID, tied to the current employee with
        ''' link type Person, type Sonstige and visibility sichtbar. Description and Value come from
        ''' the localization presets and are Nothing without services.
        ''' </summary>
        Private Function GetNewContact() As Contact
            Dim cnt As New Contact
            cnt.ContactUID = Guid.NewGuid
            cnt.EmployeeUID = _employee.EmployeeUID
            cnt.LinkType = KontaktLinkTypen.Person
            cnt.Type = KontaktTypen.Sonstige
            cnt.VisibilityLevel = Sichtbarkeitslevel.sichtbar

            cnt.Description = _services?.GetLocalizationService()?.NewContact
            cnt.Value = _services?.GetLocalizationService()?.ContactValuePreset

            Return cnt
        End Function

        ''' <summary>
        ''' Deletes in the unit of work, removes from the list, then selects the first remaining
        ''' contact instead of a neighbour. For example, removing the second of three selects the
        ''' first; removing the only contact leaves no selection, which disables CanRemoveContact.
        ''' </summary>
        Public Sub RemoveContact()
            Try
                If CanRemoveContact Then
                    _repository.EditEmployeeContacts.Delete(_selectedContact)
                    _contacts.Remove(_selectedContact)
                    HasChanges = True

                    SelectedContact = _contacts.FirstOrDefault
                    OnFocusItemChanged(NameOf(Contacts), _selectedContact)
                End If
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorDeletingContact, ex, NameOf(RemoveContact))

            End Try
        End Sub

#End Region

#Region " Operations - Addresses "

        ''' <summary>
        ''' Same rule as CanCreateContact: only a loaded employee is required.
        ''' </summary>
        Public ReadOnly Property CanCreateAddress As Boolean
            Get
                Return IsEmployeeSet
            End Get
        End Property

        Public ReadOnly Property CanRemoveAddress As Boolean
            Get
                Return IsAddressSelected
            End Get
        End Property

        ''' <summary>
        ''' False without a selection or when the selected address already has IsStandard set.
        ''' </summary>
        Public ReadOnly Property CanSetAddressAsDefault As Boolean
            Get
                Return IsAddressSelected AndAlso
                       Not _selectedAddress.IsStandard
            End Get
        End Property

        ''' <summary>
        ''' Mirrors CreateContact: unit of work first, then the list, then selection, which
        ''' refreshes the flags, and focus.
        ''' </summary>
        Public Sub CreateAddress()
            Try
                If CanCreateAddress Then
                    Dim adr = GetNewAddress()

                    _repository.EditEmployeeAddresses.Add(adr)
                    _addresses.Add(adr)
                    HasChanges = True

                    SelectedAddress = adr
                    OnFocusItemChanged(NameOf(Addresses), adr)
                End If
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorCreatingAddress, ex, NameOf(CreateAddress))

            End Try
        End Sub

        ''' <summary>
        ''' Builds an unsaved address with a fresh AddressUID and country code AAA. Country holds
        ''' that code's display name, so text and code agree at creation. The address is linked to
        ''' the current employee as Person with visibility sichtbar.
        ''' </summary>
        Private Function GetNewAddress() As Address
            Dim adr As New Address
            adr.AddressUID = Guid.NewGuid
            adr.CountryCode = Ländercodes.AAA
            adr.Country = _services?.GetEnumNamesService()?.GetName(adr.CountryCode)
            adr.EmployeeUID = _employee.EmployeeUID
            adr.LinkTyp = AdressLinkTypen.Person
            adr.VisibilityLevel = Sichtbarkeitslevel.sichtbar

            Return adr
        End Function

        ''' <summary>
        ''' Mirrors RemoveContact: after deletion the first remaining address, or Nothing, becomes
        ''' selected and focused.
        ''' </summary>
        Public Sub RemoveAddress()
            Try
                If CanRemoveAddress Then
                    _repository.EditEmployeeAddresses.Delete(_selectedAddress)
                    _addresses.Remove(_selectedAddress)
                    HasChanges = True

                    SelectedAddress = _addresses.FirstOrDefault
                    OnFocusItemChanged(NameOf(Addresses), _selectedAddress)
                End If
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorDeletingAddress, ex, NameOf(RemoveAddress))

            End Try
        End Sub

#End Region

#Region " Asynchronous actions "

        ''' <summary>
        ''' Loads nothing when services, the environment provider or the id is missing. In that case
        ''' Employee stays Nothing and every Can* flag stays False.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            ' The ?. chain produces a nullable Guid, which is Nothing whenever any link in the
            ' chain is missing.
            Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId
            If employmentId Is Nothing Then Exit Function

            Await LoadEmploymentData(employmentId.Value)
        End Function

        ''' <summary>
        ''' All three repository reads run inside a single StartNew task and are returned as one
        ''' tuple. The assignments after Await run on the context the method was called from. When
        ''' no employee matches the id, the task returns Nothing and the current data stays as it
        ''' was.
        ''' </summary>
        Public Async Function LoadEmploymentData(employmentId As Guid) As Task
            Try
                BusyOperations += 1

                Dim employeeData = Await Task.Factory.StartNew(Function()
                                                          Dim emp = _repository.EditEmployee.GetEmployeeByEmploymentId(employmentId)
                                                          If emp Is Nothing Then
                                                              Return Nothing
                                                          Else
                                                              Return Tuple.Create(emp,
                                                                                  _repository.EditEmployeeContacts.GetEmployeeContacts(emp.EmployeeUID),
                                                                                  _repository.EditEmployeeAddresses.GetEmployeeAddresses(emp.EmployeeUID))
                                                          End If
                                                      End Function)
                If employeeData IsNot Nothing Then
                    ' The employee is assigned first, so the UpdateActions calls triggered by the
                    ' collection setters already see IsEmployeeSet as True.
                    Employee = employeeData.Item1
                    ' New collection instances make the reference check in the setters pass, which
                    ' forces reselection of the first item, focus and ItemsChanged.
                    Contacts = New ObjectModel.ObservableCollection(Of Contact)(employeeData.Item2)
                    Addresses = New ObjectModel.ObservableCollection(Of Address)(employeeData.Item3)

                    OnItemsChanged()
                End If
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingEmployment, ex, NameOf(LoadEmploymentData))

            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Runs the same two saves as SaveData inside a StartNew task. After the Await only
        ''' HasChanges is cleared; on failure it stays as it was and the handler gets the exception.
        ''' </summary>
        Public Async Function SaveDataAsync() As Task
            Try
                BusyOperations += 1
                Await Task.Factory.StartNew(Sub()
                                                _repository.EditEmployeeContacts.SaveChanges()
                                                _repository.EditEmployeeAddresses.SaveChanges()
                                            End Sub)
                HasChanges = False
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSavingData, ex, NameOf(SaveDataAsync))

            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Counts as busy even when the check fails. The repository call and the in-memory
        ''' IsStandard updates share one task, so a repository exception leaves the local flags
        ''' unchanged.
        ''' </summary>
        Public Async Function SetContactAsDefaultAsync() As Task
            Try
                BusyOperations += 1
                If CanSetContactAsDefault Then
                    Await Task.Factory.StartNew(Sub()
                                                    _repository.EditEmployeeContacts.SetAsNewDefaultContact(_employee.EmployeeUID, _selectedContact)
                                                    ' The in-memory flags are updated to match the new
                                                    ' default: exactly one contact in _contacts is
                                                    ' standard, compared by ContactUID, so the list
                                                    ' agrees with the stored state without a reload.
                                                    _selectedContact.IsStandard = True
                                                    For Each cnt In _contacts.Where(Function(s) s.ContactUID <> _selectedContact.ContactUID)
                                                        cnt.IsStandard = False
                                                    Next
                                                End Sub)
                    ' Marks unsaved changes, refreshes the flags (CanSetContactAsDefault becomes
                    ' False for this contact) and asks the Contacts list to redraw, because the
                    ' IsStandard writes above raise no notifications of their own.
                    HasChanges = True
                    UpdateActions()
                    OnListContentChanged(NameOf(Contacts))
                End If
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSettingContactAsDefault, ex, NameOf(SetContactAsDefaultAsync))

            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Same sequence as the contact version, but it passes the AddressUID rather than the
        ''' object, and it reads _employee and _selectedAddress inside the task. Any exception from
        ''' there ends up in the Catch, with the busy counter still balanced by the Finally.
        ''' </summary>
        Public Async Function SetAddressAsDefaultAsync() As Task
            Try
                BusyOperations += 1
                Await Task.Factory.StartNew(Sub()
                                                _repository.EditEmployeeAddresses.SetAsNewDefaultAddress(_employee.EmployeeUID, _selectedAddress.AddressUID)
                                                _selectedAddress.IsStandard = True
                                                ' Compared by AddressUID, every other loaded address
                                                ' loses IsStandard, so exactly one address in the
                                                ' list is marked as default afterwards.
                                                For Each adr In _addresses.Where(Function(s) s.AddressUID <> _selectedAddress.AddressUID)
                                                    adr.IsStandard = False
                                                Next
                                            End Sub)
                HasChanges = True
                UpdateActions()
                OnListContentChanged(NameOf(Addresses))
            Catch ex As Exception

                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSettingAddressAsDefault, ex, NameOf(SetAddressAsDefaultAsync))

            Finally
                BusyOperations -= 1
            End Try
        End Function

#End Region

    End Class
End Namespace
