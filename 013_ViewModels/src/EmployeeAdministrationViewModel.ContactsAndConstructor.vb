' Manages an employee's contact entries and constructs the view model with its repositories,
' services, commands and lookup lists. Contacts flow through one selected item: AddContact
' registers a new Contact with the contact repository and selects it, and DeleteContact removes
' the selection and picks a neighbour. The Contact* properties read and write the selected
' EmployeeContact directly, and each setter ends in OnContactChanged, which marks the entity in
' the repository and sets HasChanges. Replacing EmployeeContacts resets the selection and
' refreshes CanAddContact and CanDeleteContact, so a list must be assigned before contacts can be
' added.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.EmployeesAdministration
Imports Models.EmployeesAdministration.Company
Imports Models.EmployeesAdministration.Employee
Imports ViewModels.Holidays
Imports ViewModels.Services

Partial Public Class EmployeeAdministrationViewModel
    Inherits ViewModelBase

#Region "Fields"

#Region "Repositories"

#End Region

#Region "Service"

#End Region


#Region "Commands"

#End Region

#End Region

    Private _familyMemberProperties As New ObservableCollection(Of FamilyMemberProperty)

#Region "Kontakte der Mitarbeiter"

    ''' <summary>
    ''' The Contact* getters read from the currently selected contact, so the new entry starts with
    ''' the selected contact's values, or with Nothing and enum defaults when nothing is selected.
    ''' It is linked to the employee through EmployeeUID with link type Person.
    ''' </summary>
    Public Sub AddContact()
        Dim _con = New Contact With {
            .ContactUID = Guid.NewGuid,
            .LinkType = KontaktLinkTypen.Person,
            .LinkUID = EmployeeUID,
            .Description = ContactDescription,
            .Value = ContactValue,
            .Type = ContactType,
            .ValidFrom = ContactValidFrom,
            .ValidUntil = ContactValidUntil,
            .VisibilityLevel = ContactVisibilityLevel
        }
        ' The contact goes into the repository and the bound collection separately, so the two
        ' only stay in step while every add goes through this method.
        _contactRepository.Add(_con)
        EmployeeContacts.Add(_con)
        ' Selecting the new contact raises change notifications for all Contact* fields, so the
        ' editors switch to it.
        EmployeeContact = _con
        HasChanges = True
    End Sub

    ''' <summary>
    ''' Keeps the selection at the same position after removal. With three contacts and the last one
    ''' (index 2) deleted, Min(2, 1) selects the new last item. Deleting index 0 selects the former
    ''' second item. Deleting the only contact gives Min(0, -1) = -1, so the selection becomes
    ''' Nothing.
    ''' </summary>
    Public Sub DeleteContact()
        ' The index must be read before Remove, because afterwards the contact is no longer in the
        ' list.
        Dim _idx = _employeeContacts.IndexOf(_employeeContact)

        _contactRepository.Delete(_employeeContact)
        EmployeeContacts.Remove(_employeeContact)
        _idx = Math.Min(_idx, EmployeeContacts.Count - 1)
        EmployeeContact = If(_idx >= 0, EmployeeContacts(_idx), Nothing)
        ' The contact count has changed even when the selection setter returns early without
        ' raising this itself.
        OnPropertyChanged("CanDeleteContact")
        HasChanges = True
    End Sub

    ''' <summary>
    ''' Assigning a new list enables adding only when the list is not Nothing and selects its first
    ''' item, or Nothing for an empty or missing list.
    ''' </summary>
    Public Property EmployeeContacts As ObservableCollection(Of Contact)
        Get
            Return _employeeContacts
        End Get
        Set(ByVal value As ObservableCollection(Of Contact))
            ' Equals compares references here, so assigning the same collection again does not
            ' reset the selection.
            If Equals(_employeeContacts, value) Then Return
            _employeeContacts = value
            ' The list change is raised before the selection is set, so bound controls hold the
            ' new items when the selected item arrives.
            OnPropertyChanged("EmployeeContacts")
            CanAddContact = value IsNot Nothing
            EmployeeContact = If(value IsNot Nothing, value.FirstOrDefault, Nothing)
            OnPropertyChanged("CanDeleteContact")
        End Set
    End Property

    ''' <summary>
    ''' Every Contact* property is computed from this selection, so all of their names are raised
    ''' whenever it changes.
    ''' </summary>
    Public Property EmployeeContact As Contact
        Get
            Return _employeeContact
        End Get
        Set(ByVal value As Contact)
            If Equals(_employeeContact, value) Then Return
            _employeeContact = value
            OnPropertyChanged("EmployeeContact")
            OnPropertyChanged("ContactDescription")
            OnPropertyChanged("ContactValue")
            OnPropertyChanged("ContactType")
            OnPropertyChanged("ContactValidFrom")
            OnPropertyChanged("ContactValidUntil")
            OnPropertyChanged("ContactVisibilityLevel")
            OnPropertyChanged("CanDeleteContact")
        End Set
    End Property

    ''' <summary>
    ''' CallerMemberName supplies the calling property's name; for example, the ContactValue setter
    ''' raises "ContactValue". With no selection nothing is marked, and no change notification is
    ''' raised.
    ''' </summary>
    Private Sub OnContactChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        If _employeeContact Is Nothing Then Return
        _contactRepository.MarkAsChanged(_employeeContact)
        OnPropertyChanged(propertyName)
        HasChanges = True
    End Sub

    Public Property ContactDescription As String
        Get
            Return _employeeContact?.Description
        End Get
        Set(ByVal value As String)
            ' The comparison uses the stored, already trimmed text, so input that differs only by
            ' surrounding spaces still passes, gets trimmed and sets HasChanges.
            If _employeeContact Is Nothing OrElse Equals(ContactDescription, value) Then Return
            ' value?.Trim() keeps Nothing as Nothing, and the trimmed text goes through
            ' GetCuttedString with a limit of 255 before it is stored.
            _employeeContact.Description = GetCuttedString(value?.Trim(), 255)
            OnContactChanged()
        End Set
    End Property

    Public Property ContactValue As String
        Get
            Return _employeeContact?.Value
        End Get
        Set(ByVal value As String)
            If _employeeContact Is Nothing OrElse Equals(ContactValue, value) Then Return
            ' Uses the same trim and 255-limit handling as the description.
            _employeeContact.Value = GetCuttedString(value?.Trim(), 255)
            OnContactChanged()
        End Set
    End Property

    Public Property ContactType As KontaktTypen
        Get
            ' GetValueOrDefault turns a missing selection into the enum's default value instead
            ' of Nothing, because the property type is not nullable.
            Return (_employeeContact?.Type).GetValueOrDefault()
        End Get
        Set(ByVal value As KontaktTypen)
            ' Equals boxes both enum values and compares them by value, so picking the current
            ' type again does nothing.
            If _employeeContact Is Nothing OrElse Equals(ContactType, value) Then Return
            _employeeContact.Type = value
            OnContactChanged()
        End Set
    End Property

    Public Property ContactValidFrom As Date?
        Get
            Return _employeeContact?.ValidFrom
        End Get
        Set(ByVal value As Date?)
            ' Equals on Date? treats two Nothing values as equal, so clearing an already empty
            ' date raises nothing.
            If _employeeContact Is Nothing OrElse Equals(ContactValidFrom, value) Then Return
            _employeeContact.ValidFrom = value
            OnContactChanged()
        End Set
    End Property

    Public Property ContactValidUntil As Date?
        Get
            Return _employeeContact?.ValidUntil
        End Get
        Set(ByVal value As Date?)
            ' ValidUntil is stored on its own, without being compared against ValidFrom.
            If _employeeContact Is Nothing OrElse Equals(ContactValidUntil, value) Then Return
            _employeeContact.ValidUntil = value
            OnContactChanged()
        End Set
    End Property

    Public Property ContactVisibilityLevel As Sichtbarkeitslevel
        Get
            Return (_employeeContact?.VisibilityLevel).GetValueOrDefault()
        End Get
        Set(ByVal value As Sichtbarkeitslevel)
            ' When no contact is selected, the getter returns the default level and this setter
            ' ignores input.
            If _employeeContact Is Nothing OrElse Equals(ContactVisibilityLevel, value) Then Return
            _employeeContact.VisibilityLevel = value
            OnContactChanged()
        End Set
    End Property

    ''' <summary>
    ''' Set only by the EmployeeContacts setter: True whenever a list is assigned, even an empty
    ''' one.
    ''' </summary>
    Public Property CanAddContact As Boolean
        Get
            Return _canAddContact
        End Get
        Set(ByVal value As Boolean)
            If Equals(_canAddContact, value) Then Return
            _canAddContact = value
            OnPropertyChanged("CanAddContact")
        End Set
    End Property

    ''' <summary>
    ''' Computed and without a backing field, so callers that change the list or the selection must
    ''' raise its name themselves, as DeleteContact and both setters above do. If(…, 0) handles a
    ''' missing list.
    ''' </summary>
    Public ReadOnly Property CanDeleteContact As Boolean
        Get
            Return If(EmployeeContacts?.Count, 0) > 0 AndAlso EmployeeContact IsNot Nothing
        End Get
    End Property

#End Region

#Region "Family Member"

    Private _familyMembers As New ObservableCollection(Of FamilyMember)

#End Region

    Private _properties As New List(Of PersonProperty)
    Private _familyMemberNotificationLevels As New List(Of NameValuePair(Of FamilienBenachrichtigungslevel))
    ''' <summary>
    ''' Per EmployeeAdministrationData entry flags; both dictionaries start empty.
    ''' </summary>
    Private _isOpen As New Dictionary(Of EmployeeAdministrationData, Boolean)
    Private _isLoading As New Dictionary(Of EmployeeAdministrationData, Boolean)
    Private _payload As New Payload

#Region "Knowen Towns of the Employees"


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Assigns every repository, service and command field before any Get* helper runs, so helpers
    ''' that read those fields, like the three functions below, find them set.
    ''' </summary>
    Public Sub New(employmentRepository As IEmploymentRepository, employeeRepository As Models.EmployeesAdministration.Employee.IEmployeeRepository, photoRepository As Models.EmployeesAdministration.Employee.IPhotoRepository,
                   addressRepository As Models.EmployeesAdministration.Employee.IAddressRepository,
                   contactRepository As Models.EmployeesAdministration.Employee.IContactRepository,
                   familyMemberRepository As Models.EmployeesAdministration.Employee.IFamilyMemberRepository, familyMemberPropertyRepository As Models.EmployeesAdministration.Employee.IFamilyMemberPropertyRepository,
                   degreeOfDisabilityRepository As Models.EmployeesAdministration.Employee.IDegreeOfDisabilityRepository,
                   employeePropertyRepository As IAttributeSkillRepository, anualDataRepository As Models.IAnualDataRepository, taxDataRepository As Models.ITaxDataRepository, contractDataRepository As Models.IContractDataRepository, workingShiftModelRepository As Models.IWorkingShiftModelRepository, defaultWorkingTimeExceptionsRepository As Models.IDefaultWorkingTimeExceptionRepository,
                   attributeSkillRepository As IAttributeSkillRepository, assignedSettlementModelRepository As Models.IAssignedSettlementModelRepository, dutyStrokeRepository As Models.IDutyStrokeRepository,
                   companyRepository As Models.ICompanyRepository, typesRepository As Models.Common.ITypesRepository, statesRepository As Models.Common.IStatesRepository,
                   personPropertyRepository As Models.EmployeesAdministration.Employee.IPersonPropertyRepository, propertyRepository As Models.Common.IPropertyRepository,
                   companyAttributeSkillRepository As Models.ICompanyAttributeSkillRepository,
                   companyEmployeeSortGroupRepository As Models.ICompanyEmployeeSortGroupRepository, companyEmployeeGroupRepository As Models.ICompanyEmployeeGroupRepository,
                   companyCostCenterRepository As Models.ICompanyCostCenterRepository,
                   companyDefaultWorkingShiftModelRepository As Models.ICompanyDefaultWorkingShiftModelRepository,
                   companyUIDs As List(Of Guid), departmentUIDs As List(Of Guid),
                   enumNameService As IEnumNamesService, exceptionHandlerService As IExceptionHandler, showCalcHolidayCommand As IShowCalcHolidayCommand,
                   editStatesCommand As Common.IEditStatesCommand, editTypesCommand As Common.IEditTypesCommand, editDefaultWorkingTimeExceptionCommand As Common.IEditDefaultWorkingTimeExceptionCommand, addAssignedSettlementModelCommand As Common.IAddAssignedSettlementModelCommand, addDutyStrokeCommand As Common.IAddDutyStrokeCommand)

        _employmentRepository = employmentRepository
        _employeeRepository = employeeRepository
        _photoRepository = photoRepository
        _addressRepository = addressRepository
        _contactRepository = contactRepository
        _familyMemberRepository = familyMemberRepository
        _familyMemberPropertyRepository = familyMemberPropertyRepository
        _degreeOfDisabilityRepository = degreeOfDisabilityRepository
        _employeePropertyRepository = employeePropertyRepository
        _attributeSkillRepository = attributeSkillRepository
        _assignedSettlementModelRepository = assignedSettlementModelRepository
        _dutyStrokeRepository = dutyStrokeRepository

        _anualDataRepository = anualDataRepository
        _taxDataRepository = taxDataRepository
        _contractDataRepository = contractDataRepository
        _workingShiftModelRepository = workingShiftModelRepository
        _defaultWorkingTimeExceptionsRepository = defaultWorkingTimeExceptionsRepository

        _companyRepository = companyRepository
        _typesRepository = typesRepository
        _statesRepository = statesRepository
        _personPropertyRepository = personPropertyRepository
        _propertyRepository = propertyRepository
        _companyAttributeSkillRepository = companyAttributeSkillRepository
        _companyEmployeeSortGroupRepository = companyEmployeeSortGroupRepository
        _companyEmployeeGroupRepository = companyEmployeeGroupRepository
        _companyCostCenterRepository = companyCostCenterRepository
        _companyDefaultWorkingShiftModelRepository = companyDefaultWorkingShiftModelRepository

        ' The lists are stored as passed in, not copied.
        _companyUIDs = companyUIDs
        _departmentUIDs = departmentUIDs

        _enumNameService = enumNameService
        _exceptionHandlerService = exceptionHandlerService
        _showCalcHolidayCommand = showCalcHolidayCommand
        _editStatesCommand = editStatesCommand
        _editTypesCommand = editTypesCommand
        _editDefaultWorkingTimeExceptionCommand = editDefaultWorkingTimeExceptionCommand
        _addAssignedSettlementModelCommand = addAssignedSettlementModelCommand
        _addDutyStrokeCommand = addDutyStrokeCommand

        ' Known towns are loaded once here, not refreshed later by this constructor.
        _knownEmployeesTowns = GetKnownEmployeesTowns()

        CountryCodes = New BindingList(Of NameValuePair(Of Ländercodes))(GetCountryCodes)


        VisibilityLevels = New BindingList(Of NameValuePair(Of Sichtbarkeitslevel))(GetVisibilityLevels)
        ContactTypes = New BindingList(Of NameValuePair(Of KontaktTypen))(GetContactTypes)
        Genders = New BindingList(Of NameValuePair(Of Geschlecht))(GetGenders)

        NamePrefixes = New BindingList(Of KeyValuePair(Of String, String))(GetNamePrefixes)
        NameAffixes = New BindingList(Of KeyValuePair(Of String, String))(GetNameAffixes)
        Salutations = New BindingList(Of NameValuePair(Of AnredeEnum))(GetSalutations)

        FamilyMemberStates = New BindingList(Of KeyValuePair(Of Guid, String))(GetFamilyMemberStates)
        FamilyMemberTypes = New BindingList(Of KeyValuePair(Of Guid, String))(GetFamilyMemberTypes)
        FamilyMemberNotificationLevels = New List(Of NameValuePair(Of FamilienBenachrichtigungslevel))(GetFamilyMemberNotificationLevels())

        ' Properties must be filled first, because the next line derives its pairs from it.
        Properties = GetProperties()
        ' Sorts by SortId and then Name and keeps only (PropertyUID, Name) pairs. For example,
        ' SortId 1 "B", SortId 1 "A" and SortId 0 "C" come out as C, A, B.
        Properties2 = New BindingList(Of KeyValuePair(Of Guid, String))((From p In Properties Order By p.SortId, p.Name Select New KeyValuePair(Of Guid, String)(p.PropertyUID, p.Name)).ToList())

        TaxClasses = New BindingList(Of NameValuePair(Of TaxClass))(GetTaxClasses)
        Confessions = New BindingList(Of NameValuePair(Of Confession))(GetConfessions)
        TaxExemptionsChildren = New BindingList(Of NameValuePair(Of Double))(GetTaxExemptionsChildren(20))

        PaymentMethods = New BindingList(Of NameValuePair(Of ZahlwegEnum))(GetPaymentMethods)
        TimeAccountTypes = New BindingList(Of NameValuePair(Of Zeitkontoart))(GetTimeAccountTypes)

        DefaultWorkingShiftModels = New BindingList(Of Models.EmployeesAdministration.Company.DefaultWorkingShiftModel)(GetDefaultWorkingShiftModels)

    End Sub

#End Region

    ''' <summary>
    ''' Reads the cost centres from the company repository on every call and orders them by SortId,
    ''' with Title breaking ties. Each becomes a NameValuePair whose Name is the title, whose Value
    ''' is the UID and whose Color is copied, ready for a colour-aware selector.
    ''' </summary>
    Private Function GetEmployeeCostCenters() As List(Of NameValuePair(Of Guid))
        Return (From g In _companyCostCenterRepository.GetCostCenters
                Order By g.SortId, g.Title
                Select New NameValuePair(Of Guid)() With {.Name = g.Title, .Value = g.CostCenterUID, .Color = g.Color}).ToList
    End Function

    ''' <summary>
    ''' Uses the same SortId-then-Title ordering and pair shape as the cost centres, with
    ''' EmployeeGroupUID as the value.
    ''' </summary>
    Private Function GetEmployeeGroups() As List(Of NameValuePair(Of Guid))
        Return (From g In _companyEmployeeGroupRepository.GetEmployeeGroups
                Order By g.SortId, g.Title
                Select New NameValuePair(Of Guid)() With {.Name = g.Title, .Value = g.EmployeeGroupUID, .Color = g.Color}).ToList
    End Function

    ''' <summary>
    ''' Uses the same pattern again for sort groups, keyed by EmployeeSortGroupUID; a fresh list is
    ''' built per call, so later repository changes show up on the next call.
    ''' </summary>
    Private Function GetEmployeeSortGroups() As List(Of NameValuePair(Of Guid))
        Return (From g In _companyEmployeeSortGroupRepository.GetEmployeeSortGroups
                Order By g.SortId, g.Title
                Select New NameValuePair(Of Guid)() With {.Name = g.Title, .Value = g.EmployeeSortGroupUID, .Color = g.Color}).ToList
    End Function

End Class
