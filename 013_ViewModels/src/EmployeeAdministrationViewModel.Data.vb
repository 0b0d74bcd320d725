Imports System.ComponentModel
Imports System.Drawing
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.EmployeesAdministration.Employee
Imports Models.EmployeesAdministration.Employment

' The part of EmployeeAdministrationViewModel that the six pieces call and none of them holds:
' the loaded data (Payload) and its loaders, the current employee and employment, the pick
' lists and the employment's header values.
Partial Public Class EmployeeAdministrationViewModel

    ''' <summary>
    ''' What one load reads for the current employment: the employee's parts only when the
    ''' employee changed (EmployeeChanged), the employment's parts every time.
    ''' </summary>
    Public Class Payload
        ''' <summary>
        ''' ShowPayloadResults branches on this flag. When True it replaces the employee, the photo
        ''' and every employee-side collection. When False it applies only the employment values and
        ''' leaves the shown employee as it was.
        ''' </summary>
        Public Property EmployeeChanged As Boolean
        ''' <summary>
        ''' The employee loaders read their key from here, so it has to be set on the shared
        ''' _payload before any LoadDataEmployee method runs.
        ''' </summary>
        Public Property EmployeeUID As Guid
        ''' <summary>
        ''' This is the key for every employment loader. ShowPayloadResults also uses it to find the
        ''' employment in Employments when Employment is left Nothing.
        ''' </summary>
        Public Property EmploymentUID As Guid
        Public Property Employee As Models.EmployeesAdministration.Employee.Employee
        ''' <summary>
        ''' ShowPayloadResults keeps only BigPicture. A Nothing photo leaves the view model's photo
        ''' Nothing through the ?. operator.
        ''' </summary>
        Public Property EmployeePhoto As Photo
        ''' <summary>
        ''' The lists start empty rather than Nothing because ShowPayloadResults passes them
        ''' straight to ObservableCollection and BindingList constructors, which throw
        ''' ArgumentNullException on Nothing. It also calls FirstOrDefault on Employments.
        ''' </summary>
        Public Property Employments As New List(Of Models.EmployeesAdministration.Employment.Employment)
        Public Property EmployeeAddresses As New List(Of Address)
        Public Property EmployeeContacts As New List(Of Contact)
        Public Property FamilyMembers As New List(Of FamilyMember)
        Public Property EmployeeDegreesOfDisability As New List(Of DegreeOfDisability)
        Public Property EmployeeAttributesSkills As New List(Of AttributeSkill)
        ''' <summary>
        ''' This has the same element type as EmployeeAttributesSkills, but it is read through
        ''' another repository and narrowed to Eigenschaft entries by LoadDataEmployeeProperties.
        ''' </summary>
        Public Property EmployeeProperties As New List(Of AttributeSkill)
        Public Property CompanyAttributeSkills As New List(Of Models.EmployeesAdministration.Company.AttributeSkill)
        ''' <summary>
        ''' This may stay Nothing, in which case ShowPayloadResults falls back to the matching entry
        ''' of Employments.
        ''' </summary>
        Public Property Employment As Models.EmployeesAdministration.Employment.Employment
        ''' <summary>
        ''' The employment-side lists below take whatever list the repository returns, with no
        ''' ToList copy. ShowPayloadResults wraps the last four in BindingLists, which hold the
        ''' given list rather than copying it.
        ''' </summary>
        Public Property EmploymentAnualData As New List(Of AnualData)
        Public Property EmploymentTaxData As New List(Of TaxData)
        Public Property EmploymentContractData As ContractData
        Public Property WorkingShiftModel As WorkingShiftModel
        Public Property DefaultWorkingTimeExceptions As New List(Of DefaultWorkingTimeException)
        Public Property AssignedSettlementModels As New List(Of AssignedSettlementModel)
        Public Property DutyStrokes As New List(Of DutyStroke)
    End Class

#Region "Current employee and employment"

    ''' <summary>
    ''' ShowPayloadResults sets this only when the payload reports an employee change. Object.Equals
    ''' handles Nothing on either side, so assigning an equal employee raises no PropertyChanged.
    ''' </summary>
    Public Property Employee As Models.EmployeesAdministration.Employee.Employee
        Get
            Return _Employee
        End Get
        Set
            If Not Equals(_Employee, Value) Then
                _Employee = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Guid is a value type, so the comparison is by value and reassigning the same UID raises
    ''' nothing.
    ''' </summary>
    Public Property EmployeeUID As Guid
        Get
            Return _employeeUID
        End Get
        Set
            If Not Equals(_employeeUID, Value) Then
                _employeeUID = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The employment to show; SetEmploymentUIDAsync sets it and loads its data.
    ''' </summary>
    Public Property EmploymentUID As Guid
        Get
            Return _employmentUID
        End Get
        Set
            ' The same value-equality rule as EmployeeUID applies: a repeated UID is ignored here,
            ' so no listener hears about it.
            If Not Equals(_employmentUID, Value) Then
                _employmentUID = Value
                OnPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The title and the period of the employment, e.g. "Service 01.02.2020 - 31.03.2021".
    ''' </summary>
    Private Function GetEmploymentDescription(employment As Models.EmployeesAdministration.Employment.Employment) As String
        If employment Is Nothing Then Return String.Empty
        ' Empty values are filtered out before the join. A missing Title yields just the Duration
        ' with no leading space, and when both are missing the result is an empty string.
        Return String.Join(" ", {employment.Title, employment.Duration}.Where(Function(s) Not String.IsNullOrEmpty(s)))
    End Function

    Private Function GetEmploymentState(employment As Models.EmployeesAdministration.Employment.Employment) As String
        If employment Is Nothing Then Return String.Empty
        ' The display text comes from _enumNameService, the same service the pick lists below use
        ' for their names.
        Return _enumNameService.GetName(employment.Status)
    End Function

    Private Function GetEmploymentColor(employment As Models.EmployeesAdministration.Employment.Employment) As Color
        ' Color.Empty is not an ARGB colour (its IsEmpty is True), so callers can tell "no
        ' employment" apart from a real colour such as black.
        If employment Is Nothing Then Return Color.Empty
        ' FromArgb(Integer) takes alpha from the top byte. The EmploymentColor setter forces that
        ' byte to FF, so colours saved through it come back opaque.
        Return Color.FromArgb(employment.Color)
    End Function

    ''' <summary>
    ''' The address's country name and validity period follow its country code and dates.
    ''' </summary>
    Private Sub SetCountryAndDuration(address As Address)
        ' This runs as the ForEach callback of LoadDataEmployeeAdresses and changes each address
        ' in place. A Nothing entry in the list is skipped instead of failing.
        If address Is Nothing Then Return
        address.Country = _enumNameService.GetName(address.CountryCode)
        address.Duration = Models.EmployeesAdministration.Employment.Employment.GetDuration(address.ValidFrom, address.ValidUntil)
    End Sub

#End Region

#Region "Load data"

    Private Sub LoadDataEmployeeBaseData()
        ' Like every loader here, it writes into the shared _payload field rather than returning a
        ' value, and it reads a UID that must already be on _payload.
        _payload.Employee = _employeeRepository.GetEmployee(_payload.EmployeeUID)
    End Sub

    ''' <summary>
    ''' The attributes and skills the companies and departments of this view offer to choose from.
    ''' </summary>
    Private Sub LoadDataEmployeeReportRecord()
        ' The filters are the view's own _companyUIDs and _departmentUIDs, so the result does not
        ' depend on which employee is loaded while those sets stay the same.
        _payload.CompanyAttributeSkills = _companyAttributeSkillRepository.GetAttributesSkills(_companyUIDs, _departmentUIDs).ToList()
    End Sub

    Private Sub LoadDataEmployeeAdresses()
        ' ToList materialises the result so that ForEach on the next line has a List to run on.
        ' That way names and periods are filled in before ShowPayloadResults copies the addresses.
        _payload.EmployeeAddresses = _addressRepository.GetEmployeeAddresses(_payload.EmployeeUID).ToList()
        _payload.EmployeeAddresses.ForEach(AddressOf SetCountryAndDuration)
    End Sub

    Private Sub LoadDataEmployeeContacts()
        _payload.EmployeeContacts = _contactRepository.GetEmployeeContacts(_payload.EmployeeUID).ToList()
    End Sub

    Private Sub LoadDataEmployeeFamilyMembers()
        _payload.FamilyMembers = _familyMemberRepository.GetEmployeeFamilyMembers(_payload.EmployeeUID).ToList()
        ' This must follow the line above because it reads the member UIDs just loaded. The result
        ' goes straight into the view model field _allMemberProperties, not onto the payload, so
        ' it changes at load time rather than when ShowPayloadResults runs. An employee without
        ' family members passes an empty UID list.
        _allMemberProperties = _familyMemberPropertyRepository.GetAllFamilyMembersProperties(_payload.FamilyMembers.Select(Function(m) m.FamilyMemberUID).ToList()).ToList()
    End Sub

    Private Sub LoadDataEmployeeDegreeOfDisability()
        _payload.EmployeeDegreesOfDisability = _degreeOfDisabilityRepository.GetEmployeeDegreesOfDisability(_payload.EmployeeUID).ToList()
    End Sub

    Private Sub LoadDataEmployeeAttributesSkills()
        _payload.EmployeeAttributesSkills = _attributeSkillRepository.GetEmployeeAttributesSkills(_payload.EmployeeUID).ToList()
    End Sub

    ''' <summary>
    ''' The employee's properties are the entries of the type that AddProperty gives, Eigenschaft.
    ''' </summary>
    Private Sub LoadDataEmployeeProperties()
        ' This and LoadDataEmployeeAttributesSkills both call a method named
        ' GetEmployeeAttributesSkills, but on different repositories. Only this one filters,
        ' keeping entries whose CompanyAttributeSkillType is Eigenschaft.
        _payload.EmployeeProperties = _employeePropertyRepository.GetEmployeeAttributesSkills(_payload.EmployeeUID).Where(Function(p) p.CompanyAttributeSkillType = PropertyTyp.Eigenschaft).ToList()
    End Sub

    ''' <summary>
    ''' The employment and the cost centres and groups it can be given.
    ''' </summary>
    Private Sub LoadDataEmploymentBaseData()
        _payload.Employment = _employmentRepository.GetEmployment(_payload.EmploymentUID)
        ' The three pick lists are assigned to bound properties directly, so they change as soon
        ' as this loader runs, before ShowPayloadResults applies the payload. Each is a new
        ' BindingList, so every load raises PropertyChanged for all three.
        EmploymentCostCenters = New BindingList(Of NameValuePair(Of Guid))(GetEmployeeCostCenters)
        EmploymentEmployeeGroups = New BindingList(Of NameValuePair(Of Guid))(GetEmployeeGroups)
        EmploymentEmployeeSortGroups = New BindingList(Of NameValuePair(Of Guid))(GetEmployeeSortGroups)
    End Sub

    Private Sub LoadDataEmploymentAnualData()
        ' The repository result is stored as returned, with no ToList copy, unlike the employee
        ' loaders above.
        _payload.EmploymentAnualData = _anualDataRepository.GetEmploymentAnualDatas(_payload.EmploymentUID)
    End Sub

    Private Sub LoadDataEmploymentTaxData()
        _payload.EmploymentTaxData = _taxDataRepository.GetEmploymentTaxDatas(_payload.EmploymentUID)
    End Sub

    Private Sub LoadDataEmploymentContractData()
        _payload.EmploymentContractData = _contractDataRepository.GetContractData(_payload.EmploymentUID)
    End Sub

    ''' <summary>
    ''' Of the shift models stored for the employment, the one that began last.
    ''' </summary>
    Private Sub LoadDataEmploymentContractDataWorkingShiftModel()
        ' OrderByDescending is stable, so among models with equal ValidFrom the one the repository
        ' returned first wins. With no models the result is Nothing. No comparison with today is
        ' made, so a model starting in the future still wins. For ValidFrom values on day 1 and
        ' day 200 of a year, the day-200 model is taken.
        _payload.WorkingShiftModel = _workingShiftModelRepository.GetEmploymentWorkingShiftModels(_payload.EmploymentUID).OrderByDescending(Function(m) m.ValidFrom).FirstOrDefault()
    End Sub

    Private Sub LoadDataEmploymentContractDataDefaultWorkingTimeException()
        _payload.DefaultWorkingTimeExceptions = _defaultWorkingTimeExceptionsRepository.GetDefaultWorkingTimeExceptions(_payload.EmploymentUID)
    End Sub

    Private Sub LoadDataEmploymentContractDataAssignedSettlementModel()
        _payload.AssignedSettlementModels = _assignedSettlementModelRepository.GetAssignedSettlementModels(_payload.EmploymentUID)
    End Sub

    Private Sub LoadDataEmploymentContractDataDutyStroke()
        _payload.DutyStrokes = _dutyStrokeRepository.GetDutyStrokes(_payload.EmploymentUID)
    End Sub

    ''' <summary>
    ''' Hands the loaded data to the bound properties; the employee's parts only when they were
    ''' reloaded.
    ''' </summary>
    Private Sub ShowPayloadResults(payload As Payload)
        ' A Nothing payload changes nothing, including the employment values below.
        If payload Is Nothing Then Return
        If payload.EmployeeChanged Then
            ' The employee-side properties are replaced as a set, each collection as a new
            ' ObservableCollection copy. Bound lists therefore see a fresh instance rather than
            ' item-by-item changes.
            EmployeeUID = payload.EmployeeUID
            Employee = payload.Employee
            ' This writes the field, not a property, so this line itself raises no change
            ' notification for the photo.
            _employeePhoto = payload.EmployeePhoto?.BigPicture
            EmployeeAddresses = New ObjectModel.ObservableCollection(Of Address)(payload.EmployeeAddresses)
            EmployeeContacts = New ObjectModel.ObservableCollection(Of Contact)(payload.EmployeeContacts)
            FamilyMembers = New ObjectModel.ObservableCollection(Of FamilyMember)(payload.FamilyMembers)
            EmployeeDegreesOfDisability = New ObjectModel.ObservableCollection(Of DegreeOfDisability)(payload.EmployeeDegreesOfDisability)
            EmployeeAttributesSkills = New ObjectModel.ObservableCollection(Of AttributeSkill)(payload.EmployeeAttributesSkills)
            EmployeeProperties = New ObjectModel.ObservableCollection(Of AttributeSkill)(payload.EmployeeProperties)
            Employments = New ObjectModel.ObservableCollection(Of Models.EmployeesAdministration.Employment.Employment)(payload.Employments)
        End If
        ' Employment is taken from the payload first. Otherwise it is looked up in
        ' payload.Employments, not in the view model's Employments, and is Nothing when no entry
        ' has that EmploymentUID. This also runs when EmployeeChanged is False, using whatever
        ' Employments list the payload carries.
        Employment = If(payload.Employment, payload.Employments.FirstOrDefault(Function(x) x.EmploymentUID = payload.EmploymentUID))
        EmploymentAnualDatas = New ObjectModel.ObservableCollection(Of AnualData)(payload.EmploymentAnualData)
        ' Unlike EmploymentAnualDatas above, the tax data, contract data and shift model go to
        ' backing fields, so these assignments raise no PropertyChanged of their own.
        _employeeTaxDatas = New ObjectModel.ObservableCollection(Of TaxData)(payload.EmploymentTaxData)
        _employmentContractData = payload.EmploymentContractData
        _workingShiftModel = payload.WorkingShiftModel
        ' BindingList wraps the payload's list instead of copying it. Edits made through these
        ' three lists therefore also change the lists on the payload.
        _defaultWorkingTimeExceptions = New BindingList(Of DefaultWorkingTimeException)(payload.DefaultWorkingTimeExceptions)
        _assignedSettlementModels = New BindingList(Of AssignedSettlementModel)(payload.AssignedSettlementModels)
        _dutyStrokes = New BindingList(Of DutyStroke)(payload.DutyStrokes)
    End Sub

#End Region

#Region "Pick lists"

    ''' <summary>
    ''' Postal code to town, from the addresses already stored; the first town met for a code wins.
    ''' </summary>
    Private Function GetKnownEmployeesTowns() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        ' This reads every stored address from the repository, not just this employee's.
        For Each address In _addressRepository.GetAllAddresses()
            ' Blank or whitespace-only ZIP or town values are skipped, and the ContainsKey test
            ' keeps the first town. For example, ("12345","Northtown") followed by
            ' ("12345","Southtown") maps 12345 to Northtown. The default ordinal comparer treats
            ' ZIPs that differ only by a space as separate keys.
            If Not String.IsNullOrWhiteSpace(address.ZIP) AndAlso Not String.IsNullOrWhiteSpace(address.Town) AndAlso Not result.ContainsKey(address.ZIP) Then result.Add(address.ZIP, address.Town)
        Next
        Return result
    End Function

    Private Function GetCountryCodes() As List(Of NameValuePair(Of Ländercodes))
        ' Each enum pick list below passes _enumNameService.GetName to CreateList as the naming
        ' function. Their display texts therefore match those used by GetEmploymentState and
        ' SetCountryAndDuration.
        Return NameValuePair(Of Ländercodes).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetVisibilityLevels() As List(Of NameValuePair(Of Sichtbarkeitslevel))
        Return NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetContactTypes() As List(Of NameValuePair(Of KontaktTypen))
        Return NameValuePair(Of KontaktTypen).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetGenders() As List(Of NameValuePair(Of Geschlecht))
        Return NameValuePair(Of Geschlecht).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetSalutations() As List(Of NameValuePair(Of AnredeEnum))
        Return NameValuePair(Of AnredeEnum).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetFamilyMemberNotificationLevels() As List(Of NameValuePair(Of FamilienBenachrichtigungslevel))
        Return NameValuePair(Of FamilienBenachrichtigungslevel).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetTaxClasses() As List(Of NameValuePair(Of TaxClass))
        Return NameValuePair(Of TaxClass).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetConfessions() As List(Of NameValuePair(Of Confession))
        Return NameValuePair(Of Confession).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    Private Function GetPaymentMethods() As List(Of NameValuePair(Of ZahlwegEnum))
        Return NameValuePair(Of ZahlwegEnum).CreateList(Function(v) _enumNameService.GetName(v))
    End Function

    ''' <summary>
    ''' Child tax exemptions come in halves: 0, 0.5, 1 ... up to maximum.
    ''' </summary>
    Private Function GetTaxExemptionsChildren(maximum As Integer) As List(Of NameValuePair(Of Double))
        ' VB's / always divides as floating point, so i / 2 yields halves. For maximum 3 the range
        ' has 7 items: 0, 0.5, 1 ... 3. Names come from Double.ToString under the current culture,
        ' so 0.5 may show as "0,5". Maximum 0 gives just 0. A negative maximum makes the count
        ' negative, and Enumerable.Range throws ArgumentOutOfRangeException.
        Return Enumerable.Range(0, maximum * 2 + 1).Select(Function(i) New NameValuePair(Of Double) With {.Value = i / 2, .Name = (i / 2).ToString()}).ToList()
    End Function

    ''' <summary>
    ''' The types and states of family members that the edit commands maintain, sorted by SortId and
    ''' name, as UID and name.
    ''' </summary>
    Private Function GetFamilyMemberTypes() As List(Of KeyValuePair(Of Guid, String))
        ' The list is ordered by SortId, with Name only breaking ties, so its order follows the
        ' stored SortId rather than the alphabet.
        Return (From t In _typesRepository.GetTypes(TypTypen.Familienangehörige, False) Order By t.SortId, t.Name Select New KeyValuePair(Of Guid, String)(t.TypeUID, t.Name)).ToList()
    End Function

    Private Function GetFamilyMemberStates() As List(Of KeyValuePair(Of Guid, String))
        ' This uses the same ordering rule as the types: SortId first, then Name.
        Return (From s In _statesRepository.GetStates(StatuswerteTypen.KategorieFamilienangehörige, False) Order By s.SortId, s.Name Select New KeyValuePair(Of Guid, String)(s.StateUID, s.Name)).ToList()
    End Function

    ''' <summary>
    ''' The name prefixes (Vorsatzwörter) and affixes (Namenszusätze) offered for a name; the key is
    ''' what the employee record stores, the value what the list shows.
    ''' </summary>
    Private Function GetNamePrefixes() As List(Of KeyValuePair(Of String, String))
        ' The entries keep the order written here. Key and value are the same text, so what the
        ' list shows is exactly what gets stored.
        Return {"von", "von der", "von und zu", "van", "van der", "de", "zu"}.Select(Function(s) New KeyValuePair(Of String, String)(s, s)).ToList()
    End Function

    Private Function GetNameAffixes() As List(Of KeyValuePair(Of String, String))
        Return {"Baron", "Freiherr", "Graf", "Prinz", "Ritter"}.Select(Function(s) New KeyValuePair(Of String, String)(s, s)).ToList()
    End Function

    Private Function GetProperties() As List(Of PersonProperty)
        Return _personPropertyRepository.GetPersonProperties().ToList()
    End Function

    Private Function GetDefaultWorkingShiftModels() As List(Of Models.EmployeesAdministration.Company.DefaultWorkingShiftModel)
        ' These are the company-wide default shift models, distinct from the single per-employment
        ' WorkingShiftModel picked by LoadDataEmploymentContractDataWorkingShiftModel.
        Return _companyDefaultWorkingShiftModelRepository.GetDefaultWorkingShiftModels().ToList()
    End Function

    ''' <summary>
    ''' These pick-list setters assign without comparing, so every assignment raises
    ''' PropertyChanged, even of the same instance. The Employment* choice lists such as
    ''' EmploymentCostCenters raise only on a new reference.
    ''' </summary>
    Public Property Properties As List(Of PersonProperty)
        Get
            Return _properties
        End Get
        Set
            _properties = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property Properties2 As BindingList(Of KeyValuePair(Of Guid, String))
        Get
            Return _properties2
        End Get
        Set
            _properties2 = Value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' This has the same element type as EmploymentVisibilityRights, but it is a separate property
    ''' holding its own list.
    ''' </summary>
    Public Property VisibilityLevels As BindingList(Of NameValuePair(Of Sichtbarkeitslevel))
        Get
            Return _visibiltyLevels
        End Get
        Set
            _visibiltyLevels = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property CountryCodes As BindingList(Of NameValuePair(Of Ländercodes))
        Get
            Return _countryCodes
        End Get
        Set
            _countryCodes = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property ContactTypes As BindingList(Of NameValuePair(Of KontaktTypen))
        Get
            Return _contactTypes
        End Get
        Set
            _contactTypes = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property Genders As BindingList(Of NameValuePair(Of Geschlecht))
        Get
            Return _genders
        End Get
        Set
            _genders = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property NamePrefixes As BindingList(Of KeyValuePair(Of String, String))
        Get
            Return _namePrefixes
        End Get
        Set
            _namePrefixes = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property NameAffixes As BindingList(Of KeyValuePair(Of String, String))
        Get
            Return _nameAffixes
        End Get
        Set
            _nameAffixes = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property Salutations As BindingList(Of NameValuePair(Of AnredeEnum))
        Get
            Return _salutations
        End Get
        Set
            _salutations = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property FamilyMemberStates As BindingList(Of KeyValuePair(Of Guid, String))
        Get
            Return _familyMemberStates
        End Get
        Set
            _familyMemberStates = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property FamilyMemberTypes As BindingList(Of KeyValuePair(Of Guid, String))
        Get
            Return _familyMemberTypes
        End Get
        Set
            _familyMemberTypes = Value
            OnPropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' This is a plain List, not a BindingList like its neighbours. Adding or removing entries
    ''' raises no list-change events; only assigning a new list notifies.
    ''' </summary>
    Public Property FamilyMemberNotificationLevels As List(Of NameValuePair(Of FamilienBenachrichtigungslevel))
        Get
            Return _familyMemberNotificationLevels
        End Get
        Set
            _familyMemberNotificationLevels = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property TaxClasses As BindingList(Of NameValuePair(Of TaxClass))
        Get
            Return _taxClasses
        End Get
        Set
            _taxClasses = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property Confessions As BindingList(Of NameValuePair(Of Confession))
        Get
            Return _confessions
        End Get
        Set
            _confessions = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property TaxExemptionsChildren As BindingList(Of NameValuePair(Of Double))
        Get
            Return _taxExemptionsChildren
        End Get
        Set
            _taxExemptionsChildren = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property PaymentMethods As BindingList(Of NameValuePair(Of ZahlwegEnum))
        Get
            Return _paymentMethods
        End Get
        Set
            _paymentMethods = Value
            OnPropertyChanged()
        End Set
    End Property

    Public Property DefaultWorkingShiftModels As BindingList(Of Models.EmployeesAdministration.Company.DefaultWorkingShiftModel)
        Get
            Return _defaultWorkingShiftModels
        End Get
        Set
            _defaultWorkingShiftModels = Value
            OnPropertyChanged()
        End Set
    End Property

#End Region

End Class
