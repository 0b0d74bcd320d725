' Manages an employee's attribute/skill entries and addresses for editing. Each kind has a list
' held in an ObservableCollection and one selected item. The detail properties have no storage of
' their own: they read and write fields of the selected model object. Every detail write marks
' that object as changed in its repository, raises the property's notification and sets
' HasChanges. Selecting another item re-raises all detail notifications so bound editors show the
' new item. Add and delete touch the repository first, then the collection, then the selection.
' Refresh methods reload the payload and restore the previous selection by UID. The remaining
' fields hold repositories, services, lookup lists and current selections for the employee's other
' sections.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.EmployeesAdministration.Employee
Imports Models.EmployeesAdministration.Employment
Imports ViewModels.Common
Imports ViewModels.Holidays
Imports ViewModels.Services

Partial Public Class EmployeeAdministrationViewModel
    Inherits ViewModelBase

#Region "EmployeeAttributesSkills"

    ''' <summary>
    ''' The old UID is captured first because assigning EmployeeAttributesSkills resets the
    ''' selection to the first item. Afterwards the item is found again by UID in the reloaded
    ''' payload. If it no longer exists, the selection becomes Nothing. If nothing was selected,
    ''' oldUID is Nothing, the comparison never yields True, and the first-item default is also
    ''' replaced by Nothing.
    ''' </summary>
    Public Sub RefreshEmployeeAttributesSkills()
        Dim oldUID = EmployeeAttributeSkill?.EmployeeAttributeSkillUID
        LoadDataEmployeeAttributesSkills()
        ' The new collection holds the same AttributeSkill references as the payload list. So the
        ' object found in the next line is also an element of the bound collection.
        EmployeeAttributesSkills = New ObservableCollection(Of AttributeSkill)(_payload.EmployeeAttributesSkills)
        EmployeeAttributeSkill = _payload.EmployeeAttributesSkills.Where(Function(es) es.EmployeeAttributeSkillUID = oldUID).Select(Function(a) a).FirstOrDefault()
    End Sub

    ''' <summary>
    ''' The template is always the first company attribute/skill. First() throws
    ''' InvalidOperationException when the payload has none. The new entry copies the template's
    ''' identity, type, category, group, name and value type, and gets a fresh UID and a white
    ''' color.
    ''' </summary>
    Public Function AddEmployeeAttributeSkill(isStandard As Boolean, changeSaveState As Boolean, setAsNewEmployeeAttributeSkill As Boolean) As AttributeSkill
        Dim companyAttributeSkill = _payload.CompanyAttributeSkills.First()
        Dim employeeAttributeSkill = New AttributeSkill With {
            .EmployeeAttributeSkillUID = Guid.NewGuid(),
            .EmployeeUID = EmployeeUID,
            .EmploymentUID = If(companyAttributeSkill.Type = PropertyTyp.Kompetenz, Guid.Empty, EmploymentUID),
            .CompanyAttributeSkillUID = companyAttributeSkill.AttributeSkillUID,
            .CompanyAttributeSkillType = companyAttributeSkill.Type,
            .CompanyAttributeSkillCategoryUID = companyAttributeSkill.CategoryUID,
            .CompanyAttributeSkillCategory = companyAttributeSkill.Category,
            .CompanyAttributeSkillColor = Color.White.ToArgb(),
            .CompanyAttributeSkillGroupUID = companyAttributeSkill.GroupUID,
            .CompanyAttributeSkillGroup = companyAttributeSkill.Group,
            .CompanyAttributeSkillName = companyAttributeSkill.Name,
            .CompanyAttributeSkillValueType = companyAttributeSkill.ValueType
    }
        ' The repository learns about the entry before it appears in the list, so it is tracked
        ' for saving even if the caller does not select it.
        _attributeSkillRepository.Add(employeeAttributeSkill)
        ' The field is assigned directly, bypassing the setter. No change notification is raised,
        ' and CanAddAttributeSkill and the current selection are left untouched.
        If _employeeAttributesSkills Is Nothing Then _employeeAttributesSkills = New ObservableCollection(Of AttributeSkill)()
        EmployeeAttributesSkills.Add(employeeAttributeSkill)

        If setAsNewEmployeeAttributeSkill Then
            Me.EmployeeAttributeSkill = employeeAttributeSkill
        End If
        ' HasChanges is only raised on request, so callers can create entries without making the
        ' document count as edited.
        If changeSaveState Then HasChanges = True
        Return employeeAttributeSkill
    End Function

    ''' <summary>
    ''' Requires a selected entry. The index is taken before removal so a neighbour can be selected.
    ''' Example: deleting index 2 of 3 leaves Count 2, Math.Min(2, 1) = 1, and the new last item is
    ''' selected. Deleting index 0 selects the item that moved into slot 0. Deleting the only item
    ''' gives Math.Min(0, -1) = -1, so the selection becomes Nothing.
    ''' </summary>
    Public Sub DeleteEmployeeAttributeSkill()
        Dim i = EmployeeAttributesSkills.IndexOf(EmployeeAttributeSkill)
        _attributeSkillRepository.Delete(EmployeeAttributeSkill)
        EmployeeAttributesSkills.Remove(EmployeeAttributeSkill)
        i = Math.Min(i, EmployeeAttributesSkills.Count - 1)
        EmployeeAttributeSkill = If(i >= 0, EmployeeAttributesSkills(i), Nothing)
        ' CanDeleteAttributeSkill also depends on the collection count, so it is raised here
        ' besides through the selection setter.
        OnPropertyChanged("CanDeleteAttributeSkill")
        HasChanges = True
    End Sub

    ''' <summary>
    ''' Collections are compared by reference, so assigning the same instance again does nothing. A
    ''' new collection enables adding and selects its first element, or Nothing when it is empty.
    ''' That selection triggers all detail notifications.
    ''' </summary>
    Public Property EmployeeAttributesSkills() As ObservableCollection(Of AttributeSkill)
        Get
            Return _employeeAttributesSkills
        End Get
        Set(value As ObservableCollection(Of AttributeSkill))
            If Not Equals(_employeeAttributesSkills, value) Then
                _employeeAttributesSkills = value
                OnPropertyChanged("EmployeeAttributesSkills")
                CanAddAttributeSkill = value IsNot Nothing
                EmployeeAttributeSkill = If(value Is Nothing, Nothing, value.FirstOrDefault())
                OnPropertyChanged("CanDeleteAttributeSkill")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every wrapper property that reads the selected entry must be listed here, or the UI keeps
    ''' showing the previous entry's value after the selection changes.
    ''' </summary>
    Public Property EmployeeAttributeSkill() As AttributeSkill
        Get
            Return _employeeAttributeSkill
        End Get
        Set(value As AttributeSkill)
            If Not Equals(_employeeAttributeSkill, value) Then
                _employeeAttributeSkill = value
                OnPropertyChanged("EmployeeAttributeSkill")
                OnPropertyChanged("AttributeSkillName")
                OnPropertyChanged("AttributeSkillTypeAsString")
                OnPropertyChanged("AttributeSkillCategoryGroup")
                OnPropertyChanged("AttributeSkillValue")
                OnPropertyChanged("AttributeSkillRemark")
                OnPropertyChanged("AttributeSkillValidFrom")
                OnPropertyChanged("AttributeSkillValidUntil")
                OnPropertyChanged("AttributeSkillRemindingOn")
                OnPropertyChanged("AttributeSkillStorno")
                OnPropertyChanged("AttributeSkillKnowHow")
                OnPropertyChanged("AttributeSkillRating")
                OnPropertyChanged("AttributeSkillRatingText")
                OnPropertyChanged("AttributeSkillProgress")
                OnPropertyChanged("AttributeSkillTarget")
                OnPropertyChanged("AttributeSkillPoints")
                OnPropertyChanged("CanDeleteAttributeSkill")
                OnPropertyChanged("IsAttributeSkillSelected")
            End If
        End Set
    End Property

    ''' <summary>
    ''' CallerMemberName fills in the calling setter's name, so detail setters call this without
    ''' arguments. It does nothing when no entry is selected. Otherwise the entry is marked for
    ''' saving and the form is flagged as changed.
    ''' </summary>
    Private Sub OnAttributeSkillChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
        If _employeeAttributeSkill Is Nothing Then Return
        _attributeSkillRepository.MarkAsChanged(_employeeAttributeSkill)
        OnPropertyChanged(propertyName)
        HasChanges = True
    End Sub

    Public ReadOnly Property AttributeSkillTypeAsString As String
        Get
            ' With no selection this falls back to the display name of PropertyTyp.Eigenschaft
            ' rather than returning Nothing.
            Return _enumNameService.GetName(If(_employeeAttributeSkill?.CompanyAttributeSkillType, PropertyTyp.Eigenschaft))
        End Get
    End Property

    Public ReadOnly Property AttributeSkillName() As String
        Get
            Return _employeeAttributeSkill?.CompanyAttributeSkillName
        End Get
    End Property

    Public ReadOnly Property AttributeSkillCategoryGroup() As String
        Get
            ' Always returns a string; with no selection it is just " / ".
            Return $"{_employeeAttributeSkill?.CompanyAttributeSkillCategory} / {_employeeAttributeSkill?.CompanyAttributeSkillGroup}"
        End Get
    End Property

    Public Property AttributeSkillValue() As String
        Get
            Return _employeeAttributeSkill?.Value
        End Get
        Set(value As String)
            ' The guard compares the raw input with the stored value before trimming. So "abc "
            ' against a stored "abc" still counts as an edit and marks the entry changed.
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillValue, value) Then Return
            ' The value is trimmed and passed to GetCuttedString with the limit 50. Nothing stays
            ' Nothing through the null-conditional Trim.
            _employeeAttributeSkill.Value = GetCuttedString(value?.Trim(), 50)
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillRemark() As String
        Get
            Return _employeeAttributeSkill?.Remark
        End Get
        Set(value As String)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillRemark, value) Then Return
            ' The remark is stored exactly as entered, without trimming or a limit.
            _employeeAttributeSkill.Remark = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillValidFrom() As Date?
        Get
            Return _employeeAttributeSkill?.ValidFrom
        End Get
        Set(value As Date?)
            ' Equals on boxed nullable dates treats two Nothing values as equal, so clearing an
            ' already empty date is ignored.
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillValidFrom, value) Then Return
            _employeeAttributeSkill.ValidFrom = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillValidUntil() As Date?
        Get
            Return _employeeAttributeSkill?.ValidUntil
        End Get
        Set(value As Date?)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillValidUntil, value) Then Return
            _employeeAttributeSkill.ValidUntil = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillRemindingOn() As Date?
        Get
            Return _employeeAttributeSkill?.RemindingOn
        End Get
        Set(value As Date?)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillRemindingOn, value) Then Return
            _employeeAttributeSkill.RemindingOn = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillStorno() As Boolean
        Get
            ' The underlying flag is not nullable, so with no selection this reports False.
            Return If(_employeeAttributeSkill?.Storno, False)
        End Get
        Set(value As Boolean)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillStorno, value) Then Return
            _employeeAttributeSkill.Storno = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillKnowHow() As String
        Get
            Return _employeeAttributeSkill?.KnowHow
        End Get
        Set(value As String)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillKnowHow, value) Then Return
            ' Same trim-and-limit handling as AttributeSkillValue, with the limit 50.
            _employeeAttributeSkill.KnowHow = GetCuttedString(value?.Trim(), 50)
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillRating() As Integer
        Get
            ' The integer wrappers report 0 when nothing is selected. Their setters ignore writes
            ' in that state.
            Return If(_employeeAttributeSkill?.Rating, 0)
        End Get
        Set(value As Integer)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillRating, value) Then Return
            _employeeAttributeSkill.Rating = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillRatingText() As String
        Get
            Return _employeeAttributeSkill?.RatingText
        End Get
        Set(value As String)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillRatingText, value) Then Return
            _employeeAttributeSkill.RatingText = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillProgress() As Integer
        Get
            Return If(_employeeAttributeSkill?.Progress, 0)
        End Get
        Set(value As Integer)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillProgress, value) Then Return
            _employeeAttributeSkill.Progress = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillTarget() As Integer
        Get
            Return If(_employeeAttributeSkill?.Target, 0)
        End Get
        Set(value As Integer)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillTarget, value) Then Return
            _employeeAttributeSkill.Target = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Public Property AttributeSkillPoints() As Integer
        Get
            Return If(_employeeAttributeSkill?.Points, 0)
        End Get
        Set(value As Integer)
            If _employeeAttributeSkill Is Nothing OrElse Equals(AttributeSkillPoints, value) Then Return
            _employeeAttributeSkill.Points = value
            OnAttributeSkillChanged()
        End Set
    End Property

    Private _canAddAttributeSkill As Boolean

    ''' <summary>
    ''' Set by the EmployeeAttributesSkills setter: True once any collection, even an empty one, has
    ''' been assigned.
    ''' </summary>
    Public Property CanAddAttributeSkill As Boolean
        Get
            Return _canAddAttributeSkill
        End Get
        Set(value As Boolean)
            If Equals(_canAddAttributeSkill, value) Then Return
            _canAddAttributeSkill = value
            OnPropertyChanged()
        End Set
    End Property

    Public ReadOnly Property CanDeleteAttributeSkill As Boolean
        Get
            ' A Nothing collection counts as 0 entries, so deleting needs both a non-empty list
            ' and a selection.
            Return (If(EmployeeAttributesSkills?.Count, 0) > 0 AndAlso EmployeeAttributeSkill IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property IsAttributeSkillSelected As Boolean
        Get
            Return _employeeAttributeSkill IsNot Nothing
        End Get
    End Property

    Private _employeeAttributesSkills As ObservableCollection(Of AttributeSkill)

    Private _employeeAttributeSkill As AttributeSkill

#End Region

#Region "EmployeeAddresses"

    ''' <summary>
    ''' Requires a selected address. After the repository switches the default, the list is reloaded
    ''' so the IsStandard flags of all addresses reflect the new default. The selection is then
    ''' restored by UID.
    ''' </summary>
    Public Sub SetAsNewDefaultAddress()
        _addressRepository.SetAsNewDefaultAddress(EmployeeUID, EmployeeAddress.AddressUID)
        RefreshEmployeeAddresses()
        HasChanges = True
    End Sub

    ''' <summary>
    ''' Same reload-and-reselect pattern as RefreshEmployeeAttributesSkills, including the Nothing
    ''' selection when no address was selected before.
    ''' </summary>
    Public Sub RefreshEmployeeAddresses()
        Dim oldUID = EmployeeAddress?.AddressUID
        LoadDataEmployeeAdresses()
        EmployeeAddresses = New ObservableCollection(Of Address)(_payload.EmployeeAddresses)
        EmployeeAddress = _payload.EmployeeAddresses.Where(Function(es) es.AddressUID = oldUID).Select(Function(a) a).FirstOrDefault()
    End Sub

    Public Function AddAddress(isStandard As Boolean, changeSaveState As Boolean, setAsNewEmployeeAddress As Boolean) As Address
        ' The field values come from the Address* properties, which read the currently selected
        ' address. A new address therefore starts as a copy of the selection. With nothing
        ' selected, street, supplement, ZIP and town are Nothing and the country is
        ' Ländercodes.Empty.
        Dim address As New Address With {
            .AddressUID = Guid.NewGuid(),
            .LinkTyp = AdressLinkTypen.Mitarbeiter,
            .LinkUID = EmployeeUID,
            .IsStandard = isStandard,
            .Street = AddressStreet,
            .Supplement = AddressSupplement,
            .ZIP = AddressZIP,
            .Town = AddressTown,
            .CountryCode = AddressCountryCode,
            .ValidFrom = AddressValidFrom,
            .ValidUntil = AddressValidUntil,
            .VisibilityLevel = AddressVisibilityLevel
        }
        _addressRepository.Add(address)
        ' The field is created directly, bypassing the setter, so no selection change or
        ' notification occurs.
        If _employeeAdresses Is Nothing Then _employeeAdresses = New ObservableCollection(Of Address)()

        EmployeeAddresses.Add(address)

        If setAsNewEmployeeAddress Then
            EmployeeAddress = address
        End If
        If changeSaveState Then HasChanges = True
        Return address
    End Function

    ''' <summary>
    ''' Same neighbour-selection logic as DeleteEmployeeAttributeSkill. Example: deleting the last
    ''' of two addresses selects the remaining one, and deleting the only address leaves Nothing
    ''' selected.
    ''' </summary>
    Public Sub DeleteAddress()
        Dim i = EmployeeAddresses.IndexOf(EmployeeAddress)
        _addressRepository.Delete(EmployeeAddress)
        EmployeeAddresses.Remove(EmployeeAddress)
        i = Math.Min(i, EmployeeAddresses.Count - 1)
        EmployeeAddress = If(i >= 0, EmployeeAddresses(i), Nothing)
        OnPropertyChanged("CanDeleteAddress")
        HasChanges = True
    End Sub

    Public Property EmployeeAddresses() As ObservableCollection(Of Address)
        Get
            Return _employeeAdresses
        End Get
        Set(value As ObservableCollection(Of Address))
            ' Reference comparison again. A new collection enables adding addresses and selects
            ' its first element.
            If Not Equals(_employeeAdresses, value) Then
                _employeeAdresses = value
                OnPropertyChanged("EmployeeAddresses")
                CanAddAddress = value IsNot Nothing
                EmployeeAddress = If(value Is Nothing, Nothing, value.FirstOrDefault())
                OnPropertyChanged("CanDeleteAddress")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each Address* wrapper that reads the selected address must be notified here when the
    ''' selection changes.
    ''' </summary>
    Public Property EmployeeAddress() As Address
        Get
            Return _employeeAddress
        End Get
        Set(value As Address)
            If Not Equals(_employeeAddress, value) Then
                _employeeAddress = value
                OnPropertyChanged("EmployeeAddress")
                OnPropertyChanged("AddressStreet")
                OnPropertyChanged("AddressSupplement")
                OnPropertyChanged("AddressZIP")
                OnPropertyChanged("AddressTown")
                OnPropertyChanged("AddressCountryCode")
                OnPropertyChanged("AddressValidFrom")
                OnPropertyChanged("AddressValidUntil")
                OnPropertyChanged("AddressVisibilityLevel")
                OnPropertyChanged("CanDeleteAddress")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as OnAttributeSkillChanged: a no-op without a selection, otherwise it marks the
    ''' address changed, notifies the calling property and sets HasChanges.
    ''' </summary>
    Private Sub OnAddressChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
        If _employeeAddress Is Nothing Then Return
        _addressRepository.MarkAsChanged(_employeeAddress)
        OnPropertyChanged(propertyName)
        HasChanges = True
    End Sub

    Public Property AddressStreet() As String
        Get
            Return _employeeAddress?.Street
        End Get
        Set(value As String)
            If _employeeAddress Is Nothing OrElse Equals(AddressStreet, value) Then Return
            ' Street, supplement and town are trimmed and passed to GetCuttedString with the limit
            ' 255.
            _employeeAddress.Street = ViewModelBase.GetCuttedString(value?.Trim(), 255)
            OnAddressChanged()
        End Set
    End Property

    Public Property AddressSupplement() As String
        Get
            Return _employeeAddress?.Supplement
        End Get
        Set(value As String)
            If _employeeAddress Is Nothing OrElse Equals(AddressSupplement, value) Then Return
            _employeeAddress.Supplement = ViewModelBase.GetCuttedString(value?.Trim(), 255)
            OnAddressChanged()
        End Set
    End Property

    Public Property AddressZIP() As String
        Get
            Return _employeeAddress?.ZIP
        End Get
        Set(value As String)
            If _employeeAddress Is Nothing OrElse Equals(AddressZIP, value) Then Return
            ' The ZIP uses the limit 10.
            _employeeAddress.ZIP = ViewModelBase.GetCuttedString(value?.Trim(), 10)
            OnAddressChanged()
            ' The town is filled automatically only when the stored town is empty or whitespace
            ' and the entered ZIP is a key of _knownEmployeesTowns. The lookup uses the raw input,
            ' not the trimmed value. The assignment goes through the AddressTown setter, so the
            ' town is also trimmed, marked changed and notified. When the dictionary is Nothing,
            ' the null-conditional yields Nothing, which the If treats as False.
            If String.IsNullOrWhiteSpace(_employeeAddress.Town) AndAlso _knownEmployeesTowns?.Keys.Contains(value) Then AddressTown = _knownEmployeesTowns(value)
        End Set
    End Property

    Public Property AddressTown() As String
        Get
            Return _employeeAddress?.Town
        End Get
        Set(value As String)
            If _employeeAddress Is Nothing OrElse Equals(AddressTown, value) Then Return
            _employeeAddress.Town = ViewModelBase.GetCuttedString(value?.Trim(), 255)
            OnAddressChanged()
        End Set
    End Property

    Public Property AddressCountryCode() As Ländercodes
        Get
            ' Ländercodes.Empty is the value shown when no address is selected.
            Return If(_employeeAddress?.CountryCode, Ländercodes.Empty)
        End Get
        Set(value As Ländercodes)
            If _employeeAddress Is Nothing OrElse Equals(AddressCountryCode, value) Then Return
            _employeeAddress.CountryCode = value
            OnAddressChanged()

            ' SetCountryAndDuration runs only after a real country change, once the address has
            ' already been marked as changed.
            SetCountryAndDuration(_employeeAddress)
        End Set
    End Property

    ''' <summary>
    ''' Backing list for EmployeeAddresses. AddAddress creates it directly when it is still Nothing.
    ''' </summary>
    Private _employeeAdresses As ObservableCollection(Of Address)

    Private _employeeAddress As Address

    Private _canAddAddress As Boolean

#End Region

    ''' <summary>
    ''' Default address, default contact and the contact list kept beside the per-section address
    ''' and contact selections.
    ''' </summary>
    Private _employeeDefaultAddress As Address

    Private _employeeDefaultContacts As BindingList(Of Contact)

    Private _employeeDefaultContact As Contact

#Region "EmployeeProperties"

    Private _employeeProperties As ObservableCollection(Of AttributeSkill)

    Private _employeeProperty As AttributeSkill

    Private _canAddEmployeeProperty As Boolean

#End Region

#Region "Employments"

    ''' <summary>
    ''' Employment list and selected employment, plus the lookup lists offered when editing an
    ''' employment.
    ''' </summary>
    Private _employments As ObservableCollection(Of Models.EmployeesAdministration.Employment.Employment)

    Private _employment As Models.EmployeesAdministration.Employment.Employment

    Private _canAddEmployment As Boolean

    Private _employmentDescription As String

    Private _employmentHeaderColor As Color

    Private _employmentState As String

    Private _employmentEmployeeSortGroups As BindingList(Of NameValuePair(Of Guid))

    Private _employmentEmployeeGroups As BindingList(Of NameValuePair(Of Guid))

    Private _employmentEmployeeTypes As BindingList(Of NameValuePair(Of MitarbeiterTyp))

    Private _employmentEmployeeCategories As BindingList(Of NameValuePair(Of MitarbeiterKategorie))

    Private _employmentVisibilityRights As BindingList(Of NameValuePair(Of Sichtbarkeitslevel))

    Private _employmentCostCenters As BindingList(Of NameValuePair(Of Guid))

    Private _timeAccountsTypes As BindingList(Of NameValuePair(Of Zeitkontoart))

    Private _employmentAnualDatas As ObservableCollection(Of AnualData)

    Private _anualData As AnualData

    Private _canAddAnualData As Boolean

#End Region

#Region "Konstruktor + Hilfsroutinen"

    ''' <summary>
    ''' German user message stating that no attribute or skill is available.
    ''' </summary>
    Const ERROR_NO_PROPERTY_AVAILABLE As String = "Es ist keine Eigenschaft / Kompetenz verfügbar."

    Private _allMemberProperties As List(Of FamilyMemberProperty)

#End Region

#Region "PersonProperties"

    Private _canAddFamilyMemberProperty As Boolean

    Private _familyMemberProperty As FamilyMemberProperty

    Private _canAddFamilyMember As Boolean

    Private _familyMember As FamilyMember

#End Region

#Region "EmployeeDegreesOfDisability"

    Private _employeeDegreesOfDisability As ObservableCollection(Of DegreeOfDisability)

    Private _employeeDegreeOfDisability As DegreeOfDisability

    Private _canAddDegreeOfDisability As Boolean

#End Region

#Region "EmployeeContacts"

    Private _employeeContacts As ObservableCollection(Of Contact)

    Private _employeeContact As Contact

    Private _canAddContact As Boolean

#End Region

#Region "Employees"

    ''' <summary>
    ''' Repositories, services and commands the view model works through. Address and
    ''' attribute/skill edits above go through _addressRepository and _attributeSkillRepository.
    ''' </summary>
    Private _employeeRepository As IEmployeeRepository

    Private _photoRepository As IPhotoRepository

    Private _addressRepository As IAddressRepository

    Private _contactRepository As IContactRepository

    Private _familyMemberRepository As IFamilyMemberRepository

    Private _familyMemberPropertyRepository As IFamilyMemberPropertyRepository

    Private _degreeOfDisabilityRepository As IDegreeOfDisabilityRepository

    Private _attributeSkillRepository As IAttributeSkillRepository

    Private _employmentRepository As IEmploymentRepository

    Private _anualDataRepository As IAnualDataRepository

    Private _taxDataRepository As ITaxDataRepository

    Private _contractDataRepository As IContractDataRepository

    Private _workingShiftModelRepository As IWorkingShiftModelRepository

    Private _defaultWorkingTimeExceptionsRepository As IDefaultWorkingTimeExceptionRepository

    Private _assignedSettlementModelRepository As IAssignedSettlementModelRepository

    Private _dutyStrokeRepository As IDutyStrokeRepository

    Private _typesRepository As ITypesRepository

    Private _statesRepository As IStatesRepository

    Private _companyRepository As ICompanyRepository

    Private _personPropertyRepository As Models.EmployeesAdministration.Employee.IPersonPropertyRepository

    Private _propertyRepository As IPropertyRepository

    ''' <summary>
    ''' Declared with the same repository interface as _attributeSkillRepository.
    ''' </summary>
    Private _employeePropertyRepository As IAttributeSkillRepository

    Private _companyAttributeSkillRepository As ICompanyAttributeSkillRepository

    Private _companyEmployeeSortGroupRepository As ICompanyEmployeeSortGroupRepository

    Private _companyEmployeeGroupRepository As ICompanyEmployeeGroupRepository

    Private _companyCostCenterRepository As ICompanyCostCenterRepository

    Private _companyDefaultWorkingShiftModelRepository As ICompanyDefaultWorkingShiftModelRepository

    ''' <summary>
    ''' UID lists of companies and departments.
    ''' </summary>
    Private _companyUIDs As List(Of Guid)

    Private _departmentUIDs As List(Of Guid)

    Private _enumNameService As IEnumNamesService

    Private _exceptionHandlerService As IExceptionHandler

    Private _showCalcHolidayCommand As IShowCalcHolidayCommand

    Private _editStatesCommand As IEditStatesCommand

    Private _editTypesCommand As IEditTypesCommand

    Private _editDefaultWorkingTimeExceptionCommand As IEditDefaultWorkingTimeExceptionCommand

    Private _addAssignedSettlementModelCommand As IAddAssignedSettlementModelCommand

    Private _addDutyStrokeCommand As IAddDutyStrokeCommand

    ''' <summary>
    ''' ZIP-to-town lookup read by the AddressZIP setter to fill an empty town.
    ''' </summary>
    Private _knownEmployeesTowns As Dictionary(Of String, String)

#End Region

#Region "PropertiesLists"

    ''' <summary>
    ''' Pick lists for combo boxes. NameValuePair lists pair a display name with an enum or UID
    ''' value.
    ''' </summary>
    Private _properties2 As BindingList(Of KeyValuePair(Of Guid, String))

    Private _visibiltyLevels As BindingList(Of NameValuePair(Of Sichtbarkeitslevel))

    Private _countryCodes As BindingList(Of NameValuePair(Of Ländercodes))

    Private _contactTypes As BindingList(Of NameValuePair(Of KontaktTypen))

    Private _genders As BindingList(Of NameValuePair(Of Geschlecht))

    Private _namePrefixes As BindingList(Of KeyValuePair(Of String, String))

    Private _nameAffixes As BindingList(Of KeyValuePair(Of String, String))

    Private _salutations As BindingList(Of NameValuePair(Of AnredeEnum))

    Private _familyMemberStates As BindingList(Of KeyValuePair(Of Guid, String))

    Private _familyMemberTypes As BindingList(Of KeyValuePair(Of Guid, String))

#End Region

    Private _employeeUID As Guid

    ''' <summary>
    ''' Current employee model, with its UID, current employment UID and display name stored beside
    ''' it.
    ''' </summary>
    Private _Employee As Models.EmployeesAdministration.Employee.Employee

    Private _employmentUID As Guid

    Private _employeeName As String

    ''' <summary>Foto des Mitarbeiters oder Nothing</summary>
    Private _employeePhoto As Byte()

    ''' <summary>
    ''' Title text for the active document.
    ''' </summary>
    Private _activeDocumentTitle As String

#Region "Add commands"

#Region "Edit commands"

#End Region

#Region "EmployeeAssignedSettlement"

    Private _employmentApplicability As ApplicabilityDay

#End Region

#End Region

#Region "EmployeeDutyStrokes"

    ''' <summary>
    ''' Duty strokes, settlement models, working time exceptions and shift models each follow the
    ''' list, selection and can-add pattern used above.
    ''' </summary>
    Private _dutyStrokes As BindingList(Of DutyStroke)

    Private _dutyStroke As DutyStroke

    Private _canAddDutyStroke As Boolean

#End Region

#Region "EmployeePaymentData"

    Private _assignedSettlementModels As BindingList(Of AssignedSettlementModel)

    Private _assignedSettlementModel As AssignedSettlementModel

    Private _canAddAssignedSettlementModel As Boolean

#End Region

#Region "EmployeeWorkingTimeException"

    Private _defaultWorkingTimeExceptions As BindingList(Of DefaultWorkingTimeException)

    Private _defaultWorkingTimeException As DefaultWorkingTimeException

    Private _canAddDefaultWorkingTimeException As Boolean

#End Region

#Region "WorkingShiftModels"

    ''' <summary>
    ''' Company-wide default shift models, separate from the employee's own working shift models.
    ''' </summary>
    Private _defaultWorkingShiftModels As BindingList(Of Models.EmployeesAdministration.Company.DefaultWorkingShiftModel)

    Private _workingShiftModels As BindingList(Of WorkingShiftModel)

    Private _workingShiftModel As WorkingShiftModel

    Private _canAddWorkingShiftModel As Boolean

#End Region

#Region "EmployementContractData"

    ''' <summary>
    ''' Contract data of the current employment and the payment method pick list.
    ''' </summary>
    Private _employmentContractData As ContractData

    Private _paymentMethods As BindingList(Of NameValuePair(Of ZahlwegEnum))

#End Region

#Region "EmployeeTaxDatas"

    ''' <summary>
    ''' Tax data list and selection, with pick lists for tax class, confession and child tax
    ''' exemptions. The exemption values are Double.
    ''' </summary>
    Private _employeeTaxDatas As ObservableCollection(Of TaxData)

    Private _employmentTaxData As TaxData

    Private _taxClasses As BindingList(Of NameValuePair(Of TaxClass))

    Private _confessions As BindingList(Of NameValuePair(Of Confession))

    Private _taxExemptionsChildren As BindingList(Of NameValuePair(Of Double))

    Private _canAddTaxData As Boolean

#End Region

End Class
