' Drives the screen where the signed-in user edits their own employee record, contacts and
' addresses, and sees read-only vacation figures for the current year. InitializeAsync loads the
' employee, contacts and addresses through the unit of work, using the employment id from the
' environment provider, and then loads the vacation summary through the command factory. Each
' editable property writes into the current employee, selected contact or selected address, and
' then goes through OnEmployeeChanged, OnContactChanged or OnAddressChanged. Those mark the entity
' as changed, set HasChanges and trigger the base auto-save. Changing the employee or a selection
' re-raises every dependent property, and UpdateActions refreshes the Can* flags.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Employees
Imports Models.EmployeesAdministration.Employee
Imports Models.Solrotro
Imports ViewModels.Services

Namespace Solrotro.Me

    ''' <summary>
    ''' Keeps one current employee and one selected contact and address, and exposes their fields as
    ''' flat bindable properties.
    ''' </summary>
    Public Class EditMyDataViewModel
        Inherits AutoSaveViewModelBase

#Region "Fields"

        ''' <summary>
        ''' The only required dependency: it tracks every edit, insert and delete, and it supplies
        ''' all loaded data.
        ''' </summary>
        Private _repository As ISolrotroUnitOfWork
        ''' <summary>
        ''' Optional, and every use goes through ?., so without it localized texts come out as
        ''' Nothing and caught exceptions are not reported.
        ''' </summary>
        Private _services As IServicesFactory
        ''' <summary>
        ''' Optional and used only to load the vacation summary; without it the summary stays
        ''' Nothing.
        ''' </summary>
        Private _commands As ISolrotroCommandFactory

#End Region

        ''' <summary>
        ''' Throws ArgumentNullException only for a missing repository; the services and commands
        ''' factories may be Nothing.
        ''' </summary>
        Public Sub New(ByVal repository As ISolrotroUnitOfWork,
                        Optional ByVal services As IServicesFactory = Nothing,
                        Optional commands As ISolrotroCommandFactory = Nothing)

            If repository Is Nothing Then
                Throw New ArgumentNullException(NameOf(repository))
            Else
                _repository = repository
            End If

            _services = services
            _commands = commands

            ' Each picker list is built once from its enum, using the enum-names service for
            ' display text; without services the name function yields Nothing.
            _Genders = NameValuePair(Of Geschlecht).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _ContactTypes = NameValuePair(Of KontaktTypen).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _VisibilityLevels = NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _CountryCodes = NameValuePair(Of Ländercodes).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))
            _Salutations = NameValuePair(Of AnredeEnum).CreateList(Function(s) services?.GetEnumNamesService()?.GetName(s))

        End Sub

#Region "Personal Data"

        ''' <summary>
        ''' Assigned only through the auto-property backing fields in the constructor, so the lists
        ''' never change after construction.
        ''' </summary>
        Public ReadOnly Property Genders As IEnumerable(Of NameValuePair(Of Geschlecht))

        Public ReadOnly Property ContactTypes As IEnumerable(Of NameValuePair(Of KontaktTypen))

        Public ReadOnly Property VisibilityLevels As IEnumerable(Of NameValuePair(Of Sichtbarkeitslevel))

        Public ReadOnly Property CountryCodes As IEnumerable(Of NameValuePair(Of Ländercodes))

        Public ReadOnly Property Salutations As IEnumerable(Of NameValuePair(Of AnredeEnum))

#End Region

#Region "Employee"

        ''' <summary>
        ''' The single employee being edited; every personal-data property reads and writes through
        ''' it.
        ''' </summary>
        Private _employee As Employee

        ''' <summary>
        ''' Assigning a new employee is treated as a load, not an edit: it raises change events for
        ''' every wrapper property and the action flags, but it does not mark anything in the unit
        ''' of work or set HasChanges.
        ''' </summary>
        Public Property Employee As Employee
            Get
                Return _employee
            End Get
            Set(ByVal value As Employee)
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

        ''' <summary>
        ''' CanCreateContact and CanCreateAddress use this flag, and the personal-data setters check
        ''' it before writing.
        ''' </summary>
        Public ReadOnly Property IsEmployeeSet As Boolean
            Get
                Return _employee IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' With no employee the getter returns Nothing and the setter ignores the value; an
        ''' unchanged value also skips marking and saving.
        ''' </summary>
        Public Property FirstName As String
            Get
                Return _employee?.FirstName
            End Get
            Set(ByVal value As String)
                If IsEmployeeSet Then
                    If Not Equals(_employee.FirstName, value) Then
                        _employee.FirstName = value
                        OnEmployeeChanged(NameOf(FirstName))
                    End If
                End If
            End Set
        End Property

        Public Property FamilyName As String
            Get
                Return _employee?.FamilyName
            End Get
            Set(ByVal value As String)
                If IsEmployeeSet Then
                    If Not Equals(_employee.FamilyName, value) Then
                        _employee.FamilyName = value
                        OnEmployeeChanged(NameOf(FamilyName))
                    End If
                End If
            End Set
        End Property

        Public Property Nickname As String
            Get
                Return _employee?.Nickname
            End Get
            Set(ByVal value As String)
                If IsEmployeeSet Then
                    If Not Equals(_employee.Nickname, value) Then
                        _employee.Nickname = value
                        OnEmployeeChanged(NameOf(Nickname))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Equals on the nullable dates treats two Nothing values as equal, so clearing an already
        ''' empty date does not trigger a save.
        ''' </summary>
        Public Property DateOfBirth As Date?
            Get
                Return _employee?.DateOfBirth
            End Get
            Set(ByVal value As Date?)
                If IsEmployeeSet Then
                    If Not Equals(_employee.DateOfBirth, value) Then
                        _employee.DateOfBirth = value
                        OnEmployeeChanged(NameOf(DateOfBirth))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the enum's zero value when no employee is loaded, because the getter cannot
        ''' return Nothing for a value type.
        ''' </summary>
        Public Property Gender As Geschlecht
            Get
                Return If(_employee Is Nothing, 0, _employee.Gender)
            End Get
            Set(ByVal value As Geschlecht)
                If IsEmployeeSet Then
                    If Not Equals(_employee.Gender, value) Then
                        _employee.Gender = value
                        OnEmployeeChanged(NameOf(Gender))
                    End If
                End If
            End Set
        End Property

        Public Property Salutation As AnredeEnum
            Get
                ' The same zero fallback as Gender; the setter compares with <> directly, which
                ' has the same effect as Equals for an enum.
                Return If(_employee Is Nothing, 0, _employee.Salutation)
            End Get
            Set(ByVal value As AnredeEnum)
                If IsEmployeeSet Then
                    If _employee.Salutation <> value Then
                        _employee.Salutation = value
                        OnEmployeeChanged(NameOf(Salutation))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every caller passes NameOf explicitly, so CallerMemberName only applies as a default.
        ''' The order is: mark the employee dirty in the unit of work, set HasChanges, let the base
        ''' auto-save run, then notify the UI. For example, changing FirstName from "Anna" to "Anne"
        ''' runs all four steps once, while setting "Anne" again stops at the Equals check.
        ''' </summary>
        Private Sub OnEmployeeChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
            If IsEmployeeSet Then
                _repository.EditEmployee.MarkAsChanged(_employee)
                HasChanges = True
                OnSaveChanges()
                OnPropertyChanged(propertyName)
            End If
        End Sub

#End Region

#Region "Contacts"

        ''' <summary>
        ''' Starts as an empty collection, so CreateContact can add to it before any data is loaded.
        ''' </summary>
        Private _contacts As New ObservableCollection(Of Contact)

        Public Property Contacts As ObservableCollection(Of Contact)
            Get
                Return _contacts
            End Get
            Set(ByVal value As ObservableCollection(Of Contact))
                ' Replacing the list selects its first item, or Nothing if the list is empty, and
                ' moves focus there. With an empty list IsContactSelected becomes False, and
                ' remove and set-default are disabled.
                If Not Equals(_contacts, value) Then
                    _contacts = value
                    OnPropertyChanged(NameOf(Contacts))
                    SelectedContact = If(value IsNot Nothing, value.FirstOrDefault(), Nothing)
                    OnFocusItemChanged(NameOf(Contacts), _selectedContact)
                End If
            End Set
        End Property

        Private _selectedContact As Contact

        Public Property SelectedContact As Contact
            Get
                Return _selectedContact
            End Get
            Set(ByVal value As Contact)
                ' Every Contact* wrapper reads through this field, so each one is re-raised here
                ' along with the action flags.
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

        ''' <summary>
        ''' The attribute ties this property to the Contacts list by name; ContactTyp, the validity
        ''' dates and ContactVisibility carry no such tag.
        ''' </summary>
        <ListContent(NameOf(Contacts))>
        Public Property ContactDescription As String
            Get
                Return _selectedContact?.Description
            End Get
            Set(ByVal value As String)
                If IsContactSelected Then
                    If Not Equals(_selectedContact.Description, value) Then
                        _selectedContact.Description = value
                        OnContactChanged(NameOf(ContactDescription))
                    End If
                End If
            End Set
        End Property

        <ListContent(NameOf(Contacts))>
        Public Property ContactValue As String
            Get
                Return _selectedContact?.Value
            End Get
            Set(ByVal value As String)
                If IsContactSelected Then
                    If Not Equals(_selectedContact.Value, value) Then
                        _selectedContact.Value = value
                        OnContactChanged(NameOf(ContactValue))
                    End If
                End If
            End Set
        End Property

        Public Property ContactTyp As KontaktTypen
            Get
                ' The zero enum value stands in when no contact is selected.
                Return If(_selectedContact Is Nothing, 0, _selectedContact.Type)
            End Get
            Set(ByVal value As KontaktTypen)
                If IsContactSelected Then
                    If value <> _selectedContact.Type Then
                        _selectedContact.Type = value
                        OnContactChanged(NameOf(ContactTyp))
                    End If
                End If
            End Set
        End Property

        Public Property ContactValidFrom As Date?
            Get
                Return _selectedContact?.ValidFrom
            End Get
            Set(ByVal value As Date?)
                If IsContactSelected Then
                    If Not Equals(_selectedContact.ValidFrom, value) Then
                        _selectedContact.ValidFrom = value
                        OnContactChanged(NameOf(ContactValidFrom))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clears the date through the property setter, so the change is marked and saved like any
        ''' other edit; it does nothing when no contact is selected or the date is already empty.
        ''' </summary>
        Public Sub RemoveContactValidFrom()
            ContactValidFrom = Nothing
        End Sub

        Public Property ContactValidUntil As Date?
            Get
                Return _selectedContact?.ValidUntil
            End Get
            Set(ByVal value As Date?)
                If IsContactSelected Then
                    If Not Equals(_selectedContact.ValidUntil, value) Then
                        _selectedContact.ValidUntil = value
                        OnContactChanged(NameOf(ContactValidUntil))
                    End If
                End If
            End Set
        End Property

        Public Sub RemoveContactValidUntil()
            ContactValidUntil = Nothing
        End Sub

        Public Property ContactVisibility As Sichtbarkeitslevel
            Get
                Return If(_selectedContact Is Nothing, 0, _selectedContact.VisibilityLevel)
            End Get
            Set(ByVal value As Sichtbarkeitslevel)
                If IsContactSelected Then
                    If _selectedContact.VisibilityLevel <> value Then
                        _selectedContact.VisibilityLevel = value
                        OnContactChanged(NameOf(ContactVisibility))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Marks the selected contact, not the employee, in the contacts repository; otherwise it
        ''' follows the same order as OnEmployeeChanged.
        ''' </summary>
        Private Sub OnContactChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
            If IsContactSelected Then
                _repository.EditEmployeeContacts.MarkAsChanged(_selectedContact)
                HasChanges = True
                OnSaveChanges()
                OnPropertyChanged(propertyName)
            End If
        End Sub

#End Region

#Region "Addresses"

        ''' <summary>
        ''' Starts empty for the same reason as _contacts: CreateAddress may add to it before any
        ''' load.
        ''' </summary>
        Private _addresses As New ObservableCollection(Of Address)

        Public Property Addresses As ObservableCollection(Of Address)
            Get
                Return _addresses
            End Get
            Set(ByVal value As ObservableCollection(Of Address))
                ' Selects the first address of the new list, or Nothing for an empty one, then
                ' moves focus to it.
                If Not Equals(_addresses, value) Then
                    _addresses = value
                    OnPropertyChanged(NameOf(Addresses))
                    SelectedAddress = If(value IsNot Nothing, value.FirstOrDefault(), Nothing)
                    OnFocusItemChanged(NameOf(Addresses), _selectedAddress)
                End If
            End Set
        End Property

        Private _selectedAddress As Address

        Public Property SelectedAddress As Address
            Get
                Return _selectedAddress
            End Get
            Set(ByVal value As Address)
                ' All Address* wrappers, including AddressCountry, read through the selection and
                ' are re-raised here.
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

        ''' <summary>
        ''' Tags this property with the Addresses list name, as with the contact description and
        ''' value properties.
        ''' </summary>
        <ListContent(NameOf(Addresses))>
        Public Property AddressStreet As String
            Get
                Return _selectedAddress?.Street
            End Get
            Set(ByVal value As String)
                If IsAddressSelected Then
                    If Not Equals(_selectedAddress.Street, value) Then
                        _selectedAddress.Street = value
                        OnAddressChanged(NameOf(AddressStreet))
                    End If
                End If
            End Set
        End Property

        <ListContent(NameOf(Addresses))>
        Public Property AddressSupplement As String
            Get
                Return _selectedAddress?.Supplement
            End Get
            Set(ByVal value As String)
                If IsAddressSelected Then
                    If Not Equals(_selectedAddress.Supplement, value) Then
                        _selectedAddress.Supplement = value
                        OnAddressChanged(NameOf(AddressSupplement))
                    End If
                End If
            End Set
        End Property

        <ListContent(NameOf(Addresses))>
        Public Property AddressPostcode As String
            Get
                Return _selectedAddress?.ZIP
            End Get
            Set(ByVal value As String)
                If IsAddressSelected Then
                    If Not Equals(_selectedAddress.ZIP, value) Then
                        _selectedAddress.ZIP = value
                        OnAddressChanged(NameOf(AddressPostcode))
                    End If
                End If
            End Set
        End Property

        <ListContent(NameOf(Addresses))>
        Public Property AddressTown As String
            Get
                Return _selectedAddress?.Town
            End Get
            Set(ByVal value As String)
                If IsAddressSelected Then
                    If Not Equals(_selectedAddress.Town, value) Then
                        _selectedAddress.Town = value
                        OnAddressChanged(NameOf(AddressTown))
                    End If
                End If
            End Set
        End Property

        Public Property AddressCountryCode As Ländercodes
            Get
                ' Falls back to Ländercodes.Empty rather than a bare zero. Changing the code here
                ' does not update AddressCountry; the two are stored independently and only kept
                ' consistent when GetNewAddress creates an address.
                Return If(_selectedAddress Is Nothing, Ländercodes.Empty, _selectedAddress.CountryCode)
            End Get
            Set(ByVal value As Ländercodes)
                If IsAddressSelected Then
                    If _selectedAddress.CountryCode <> value Then
                        _selectedAddress.CountryCode = value
                        OnAddressChanged(NameOf(AddressCountryCode))
                    End If
                End If
            End Set
        End Property

        Public Property AddressValidFrom As Date?
            Get
                Return _selectedAddress?.ValidFrom
            End Get
            Set(ByVal value As Date?)
                If IsAddressSelected Then
                    If Not Equals(_selectedAddress.ValidFrom, value) Then
                        _selectedAddress.ValidFrom = value
                        OnAddressChanged(NameOf(AddressValidFrom))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Clears through the setter, so the removal is tracked and auto-saved.
        ''' </summary>
        Public Sub RemoveAddressValidFrom()
            AddressValidFrom = Nothing
        End Sub

        Public Property AddressValidUntil As Date?
            Get
                Return _selectedAddress?.ValidUntil
            End Get
            Set(ByVal value As Date?)
                If IsAddressSelected Then
                    If Not Equals(_selectedAddress.ValidUntil, value) Then
                        _selectedAddress.ValidUntil = value
                        OnAddressChanged(NameOf(AddressValidUntil))
                    End If
                End If
            End Set
        End Property

        Public Sub RemoveAddressValidUntil()
            AddressValidUntil = Nothing
        End Sub

        Public Property AddressVisibility As Sichtbarkeitslevel
            Get
                Return If(_selectedAddress Is Nothing, 0, _selectedAddress.VisibilityLevel)
            End Get
            Set(ByVal value As Sichtbarkeitslevel)
                If IsAddressSelected Then
                    If _selectedAddress.VisibilityLevel <> value Then
                        _selectedAddress.VisibilityLevel = value
                        OnAddressChanged(NameOf(AddressVisibility))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Free-text country name, separate from AddressCountryCode and edited on its own.
        ''' </summary>
        Public Property AddressCountry As String
            Get
                Return _selectedAddress?.Country
            End Get
            Set(ByVal value As String)
                If IsAddressSelected Then
                    If Not Equals(_selectedAddress.Country, value) Then
                        _selectedAddress.Country = value
                        OnAddressChanged(NameOf(AddressCountry))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Marks the selected address in the addresses repository before setting HasChanges, saving
        ''' and notifying.
        ''' </summary>
        Private Sub OnAddressChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
            If IsAddressSelected Then
                _repository.EditEmployeeAddresses.MarkAsChanged(_selectedAddress)
                HasChanges = True
                OnSaveChanges()
                OnPropertyChanged(propertyName)
            End If
        End Sub

#End Region

#Region "Vacation"

        ''' <summary>
        ''' Filled only by LoadEmploymentVacationSummarys; nothing here edits it, so it never marks
        ''' changes.
        ''' </summary>
        Private _currentYearVacationSummary As VacationSummary

        Public Property CurrentYearVacationSummary As VacationSummary
            Get
                Return _currentYearVacationSummary
            End Get
            Set(ByVal value As VacationSummary)
                ' Every Vacation* property derives from this object, so all of them are re-raised
                ' when it is replaced.
                If Not Equals(_currentYearVacationSummary, value) Then
                    _currentYearVacationSummary = value
                    OnPropertyChanged(NameOf(CurrentYearVacationSummary))
                    OnPropertyChanged(NameOf(VacationRestPreviousYear))
                    OnPropertyChanged(NameOf(VacationExpired))
                    OnPropertyChanged(NameOf(VacationDays))
                    OnPropertyChanged(NameOf(VacationTakenDays))
                    OnPropertyChanged(NameOf(VacationDiseaseDays))
                    OnPropertyChanged(NameOf(VacationEntitledDays))
                    OnPropertyChanged(NameOf(VacationRest))
                End If
            End Set
        End Property

        ''' <summary>
        ''' If(..., 0) yields 0 while no summary is loaded; the other vacation properties use the
        ''' same fallback.
        ''' </summary>
        Public ReadOnly Property VacationRestPreviousYear As Double
            Get
                Return If(_currentYearVacationSummary?.RestPreviousYear, 0)
            End Get
        End Property

        Public ReadOnly Property VacationExpired As Double
            Get
                Return If(_currentYearVacationSummary?.Expired, 0)
            End Get
        End Property

        Public ReadOnly Property VacationDays As Double
            Get
                Return If(_currentYearVacationSummary?.Days, 0)
            End Get
        End Property

        Public ReadOnly Property VacationTakenDays As Double
            Get
                Return If(_currentYearVacationSummary?.TakenDays, 0)
            End Get
        End Property

        Public ReadOnly Property VacationDiseaseDays As Double
            Get
                Return If(_currentYearVacationSummary?.DiseaseDays, 0)
            End Get
        End Property

        Public ReadOnly Property VacationEntitledDays As Double
            Get
                Return If(_currentYearVacationSummary?.EntitledDays, 0)
            End Get
        End Property

        Public ReadOnly Property VacationRest As Double
            Get
                Return If(_currentYearVacationSummary?.Rest, 0)
            End Get
        End Property


#End Region

#Region "Actions"

        ''' <summary>
        ''' Called after the employee, a selection or a default flag changes, because every Can*
        ''' property depends on one of those.
        ''' </summary>
        Private Sub UpdateActions()
            OnPropertyChanged(NameOf(CanCreateContact))
            OnPropertyChanged(NameOf(CanRemoveContact))
            OnPropertyChanged(NameOf(CanSetContactAsDefault))
            OnPropertyChanged(NameOf(CanCreateAddress))
            OnPropertyChanged(NameOf(CanRemoveAddress))
            OnPropertyChanged(NameOf(CanSetAddressAsDefault))
        End Sub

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

        Public ReadOnly Property CanSetContactAsDefault As Boolean
            Get
                ' AndAlso stops before reading IsStandard when nothing is selected, so a null
                ' selection gives False instead of an exception.
                Return IsContactSelected AndAlso Not _selectedContact.IsStandard
            End Get
        End Property

        ''' <summary>
        ''' The new contact is registered in the unit of work before it joins the visible list, and
        ''' it is selected only after the save is triggered. Any exception goes to the services'
        ''' handler with a localized message; without services the catch does nothing further.
        ''' </summary>
        Public Sub CreateContact()
            Try
                If CanCreateContact Then
                    Dim newContact = GetNewContact()
                    _repository.EditEmployeeContacts.Add(newContact)
                    _contacts.Add(newContact)
                    HasChanges = True
                    OnSaveChanges()
                    SelectedContact = newContact
                    OnFocusItemChanged(NameOf(Contacts), newContact)

                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService?.ErrorCreatingContact, ex, NameOf(CreateContact))
            End Try
        End Sub

        ''' <summary>
        ''' CreateContact calls this only after CanCreateContact confirmed that _employee is set,
        ''' which EmployeeUID needs. The defaults are a fresh Guid, phone type, visibility Eigenen,
        ''' and localized description and value texts, which are Nothing without services.
        ''' </summary>
        Private Function GetNewContact() As Contact
            Dim result = New Contact
            result.ContactUID = Guid.NewGuid
            result.EmployeeUID = _employee.EmployeeUID
            result.LinkType = KontaktLinkTypen.Mitarbeiterkontakt
            result.Type = KontaktTypen.Telefon
            result.VisibilityLevel = Sichtbarkeitslevel.Eigenen
            result.Description = _services?.GetLocalizationService?.NewContact
            result.Value = _services?.GetLocalizationService?.ContactValuePreset
            Return result
        End Function

        ''' <summary>
        ''' The contact is deleted in the unit of work first, then removed from the list, and the
        ''' first remaining contact becomes selected. For example, removing B from [A, B, C] leaves
        ''' [A, C] with A selected; removing the last contact leaves the selection Nothing.
        ''' </summary>
        Public Sub RemoveContact()
            Try
                If CanRemoveContact Then
                    _repository.EditEmployeeContacts.Delete(_selectedContact)
                    _contacts.Remove(_selectedContact)
                    HasChanges = True
                    OnSaveChanges()
                    SelectedContact = _contacts.FirstOrDefault()
                    OnFocusItemChanged(NameOf(Contacts), _selectedContact)
                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService?.ErrorDeletingContact, ex, NameOf(RemoveContact))
            End Try
        End Sub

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

        Public ReadOnly Property CanSetAddressAsDefault As Boolean
            Get
                Return IsAddressSelected AndAlso Not _selectedAddress.IsStandard
            End Get
        End Property

        ''' <summary>
        ''' Same sequence as CreateContact: register, add to the list, mark and save, then select
        ''' and focus the new address.
        ''' </summary>
        Public Sub CreateAddress()
            Try
                If CanCreateAddress Then
                    Dim newAddress = GetNewAddress()
                    _repository.EditEmployeeAddresses.Add(newAddress)
                    _addresses.Add(newAddress)
                    HasChanges = True
                    OnSaveChanges()
                    SelectedAddress = newAddress
                    OnFocusItemChanged(NameOf(Addresses), newAddress)

                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService?.ErrorCreatingAddress, ex, NameOf(CreateAddress))
            End Try
        End Sub

        ''' <summary>
        ''' Country starts as the display name of Keines_Angegeben, so the code and the text agree
        ''' when the address is created.
        ''' </summary>
        Private Function GetNewAddress() As Address
            Dim result = New Address
            result.AddressUID = Guid.NewGuid
            result.CountryCode = Ländercodes.Keines_Angegeben
            result.Country = _services?.GetEnumNamesService()?.GetName(result.CountryCode)
            result.EmployeeUID = _employee.EmployeeUID
            result.LinkTyp = AdressLinkTypen.Privatadresse
            result.VisibilityLevel = Sichtbarkeitslevel.Eigenen
            Return result
        End Function

        ''' <summary>
        ''' Mirrors RemoveContact: delete, remove from the list, then fall back to the first
        ''' remaining address or Nothing.
        ''' </summary>
        Public Sub RemoveAddress()
            Try
                If CanRemoveAddress Then
                    _repository.EditEmployeeAddresses.Delete(_selectedAddress)
                    _addresses.Remove(_selectedAddress)
                    HasChanges = True
                    OnSaveChanges()
                    SelectedAddress = _addresses.FirstOrDefault()
                    OnFocusItemChanged(NameOf(Addresses), _selectedAddress)
                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService?.ErrorDeletingAddress, ex, NameOf(RemoveAddress))
            End Try
        End Sub

        ''' <summary>
        ''' BusyOperations goes up before the CanSetContactAsDefault check and down in Finally, so
        ''' the counter stays balanced whether the call does nothing, succeeds or throws. The
        ''' repository call and the flag updates run in a task. The code after the Await re-raises
        ''' the action flags and the Contacts list content so the default markers redraw.
        ''' </summary>
        Public Async Function SetContactAsDefaultAsync() As Task
            Try
                BusyOperations += 1
                If CanSetContactAsDefault Then
                    Await Task.Factory.StartNew(
                        Sub()
                            ' The repository receives the whole contact object here, while the
                            ' address variant receives only the AddressUID.
                            _repository.EditEmployeeContacts.SetAsNewDefaultContact(_employee.EmployeeUID, _selectedContact)
                            _selectedContact.IsStandard = True
                            ' Clears the flag on every other contact, compared by ContactUID. For
                            ' example, with A standard and B selected, B ends True and A ends
                            ' False.
                            For Each s In _contacts.Where(Function(i) i.ContactUID <> _selectedContact.ContactUID)
                                s.IsStandard = False
                            Next
                        End Sub)
                    HasChanges = True
                    OnSaveChanges()
                    UpdateActions()
                    OnListContentChanged(NameOf(Contacts))
                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService?.ErrorSettingContactAsDefault, ex, NameOf(SetContactAsDefaultAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Unlike the contact variant, this method has no Can* check of its own and reads _employee
        ''' and _selectedAddress directly. Any exception raised inside the task is rethrown at the
        ''' Await and handled by the catch below.
        ''' </summary>
        Public Async Function SetAddressAsDefaultAsync() As Task
            Try
                BusyOperations += 1
                Await Task.Factory.StartNew(
                    Sub()
                        _repository.EditEmployeeAddresses.SetAsNewDefaultAddress(_employee.EmployeeUID, _selectedAddress.AddressUID)
                        _selectedAddress.IsStandard = True
                        ' The loop leaves exactly one address in the list flagged as standard: the
                        ' selected one, matched by AddressUID.
                        For Each s In _addresses.Where(Function(i) i.AddressUID <> _selectedAddress.AddressUID)
                            s.IsStandard = False
                        Next
                    End Sub)
                HasChanges = True
                OnSaveChanges()
                UpdateActions()
                OnListContentChanged(NameOf(Addresses))
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService?.ErrorSettingAddressAsDefault, ex, NameOf(SetAddressAsDefaultAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

#End Region


#Region "Data Loading"

        ''' <summary>
        ''' The loading notice starts before both loads and ends in Finally, so it closes even if a
        ''' load fails. The vacation summary is loaded only after the employee data has finished.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            Try
                _services?.GetLoadingNotificationService?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingMyData)
                Await LoadEmploymentData()
                Await LoadEmploymentVacationSummarys()
            Finally
                _services?.GetLoadingNotificationService?.EndLoading(Me)
            End Try
        End Function

        ''' <summary>
        ''' Exit Function inside the Try still runs the Finally, so BusyOperations is decremented
        ''' even when no employment id is available. This happens when the provider returns Nothing
        ''' or no services were supplied.
        ''' </summary>
        Public Async Function LoadEmploymentData() As Task
            Try
                BusyOperations += 1
                Dim employmentId = _services?.GetEnvironmentProvider?.GetUserEmploymentId
                If employmentId Is Nothing Then Exit Function
                ' The three repository queries run together in one task. An unknown employment id
                ' makes the task return Nothing, which leaves the current employee and lists
                ' unchanged.
                Dim data = Await Task.Factory.StartNew(Function()

                                                           Dim unitEmployee = _repository.EditEmployee.GetEmployeeByEmploymentId(employmentId.Value)
                                                           If unitEmployee Is Nothing Then Return Nothing
                                                           Return Tuple.Create(unitEmployee,
                                                                               _repository.EditEmployeeContacts.GetEmployeeContacts(unitEmployee.EmployeeUID),
                                                                               _repository.EditEmployeeAddresses.GetEmployeeAddresses(unitEmployee.EmployeeUID))
                                                       End Function)
                ' Employee is assigned before the lists, so its notifications fire first; each
                ' list setter then selects its own first item. For example, an employee with two
                ' contacts and no addresses ends with the first contact selected and
                ' SelectedAddress Nothing.
                If data IsNot Nothing Then
                    Employee = data.Item1
                    Contacts = New ObservableCollection(Of Contact)(data.Item2)
                    Addresses = New ObservableCollection(Of Address)(data.Item3)
                End If
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingEmployment, ex, NameOf(LoadEmploymentData))
            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Uses the same early exit on a missing employment id, with the Finally still balancing
        ''' BusyOperations.
        ''' </summary>
        Private Async Function LoadEmploymentVacationSummarys() As Task
            Try
                BusyOperations += 1
                Dim employmentId = _services?.GetEnvironmentProvider?.GetUserEmploymentId
                If employmentId Is Nothing Then Exit Function

                ' The year comes from Date.Today at call time. Without a command factory the task
                ' returns Nothing, and every Vacation* property then reads 0.
                CurrentYearVacationSummary = Await Task.Factory.StartNew(Function() _commands?.GetEmploymentVacationSummaryCommand()?.GetYearVacationSummary(employmentId.Value, Date.Today.Year))

            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService?.ErrorLoadingAbsences, ex, NameOf(LoadEmploymentVacationSummarys))
            Finally
                BusyOperations -= 1
            End Try
        End Function

#End Region
    End Class
End Namespace
