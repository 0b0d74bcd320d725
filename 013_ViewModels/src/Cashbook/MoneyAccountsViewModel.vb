' Backs an editor for money accounts, their side terminals and their matchings, working on one
' ICashbookUnitOfWork. LoadDataAsync fetches the accounts and lookup lists on worker threads and
' keeps the complete side terminal and matching lists in memory. It then assigns Accounts, whose
' setter selects the first account. Selecting an account raises notifications for every Account*
' projection and rebuilds the filtered departments, cost centers, side terminals and matchings for
' it. Edits go straight into the selected model objects, are marked as changed in the repository
' and set HasUnsavedChanges until SaveDataAsync commits them.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports HumanResourcesEnums.Cashbook
Imports Matchings = HumanResourcesEnums.Cashbook.Matchings
Imports Models.Assignment
Imports Models.Cashbook
Imports Models.Common
Imports Models.Repositories
Imports ViewModels.Common
Imports ViewModels.Services
Imports MoneyAccount = Models.Cashbook.MoneyAccount

Namespace Cashbook
Public Class MoneyAccountsViewModel
  Inherits ViewModelBase

#Region "Fields"

  ''' <summary>
  ''' Every read, add, delete and change mark goes through this unit of work, and SaveDataAsync
  ''' commits them all together.
  ''' </summary>
  Private _repository As ICashbookUnitOfWork
  Private ReadOnly _exceptionHandler As IExceptionHandler
  Private _accounts As ObservableCollection(Of MoneyAccount)
  ''' <summary>
  ''' The Types, Categories and Groups lists each begin with an empty-id entry added by their Get*
  ''' function, so an account without a value still matches an item.
  ''' </summary>
  Private _types As List(Of Type) = New List(Of Type)
  Private _categories As List(Of Category) = New List(Of Category)
  Private _groups As List(Of Group) = New List(Of Group)
  Private _visibilityLevels As List(Of NameValuePair(Of Sichtbarkeitslevel)) = New List(Of NameValuePair(Of Sichtbarkeitslevel))
  Private _dayCloseTypes As List(Of NameValuePair(Of GeldkontoAbschlussTypen)) = New List(Of NameValuePair(Of GeldkontoAbschlussTypen))
  Private _finalStockTypes As List(Of NameValuePair(Of GeldkontoEndbestandTypen)) = New List(Of NameValuePair(Of GeldkontoEndbestandTypen))
  Private _terminalCloseTypes As List(Of NameValuePair(Of GeldkontoKassensturzTypen)) = New List(Of NameValuePair(Of GeldkontoKassensturzTypen))
  Private _businesses As List(Of Business) = New List(Of Business)
  ''' <summary>
  ''' Holds every loaded department including the "Alle" entry; Departments below is the subset that
  ''' SetDepartments filters for the selected account's business.
  ''' </summary>
  Private _availableDepartments As IEnumerable(Of Department)
  Private _departments As List(Of Department) = New List(Of Department)
  Private _accountCategories As IList(Of Category) = New Category() {}
  Private _accountGroups As IList(Of Group) = New Group() {}
  ''' <summary>
  ''' Holds every cost center from LoadMatchingMetadataAsync; _costCenters is the per-business
  ''' subset that SetCostCenters refills in place.
  ''' </summary>
  Private _allCostCenters As IList(Of CostCenter) = New CostCenter() {}
  Private _costCenters As New ObservableCollection(Of CostCenter)
  Private _AccountOperators As IList(Of NameValuePair(Of Matchings.AccountOperators))
  Private _AccountCategoryOperators As IList(Of NameValuePair(Of Matchings.LinkFieldOperators))
  Private _AccountGroupOperators As IList(Of NameValuePair(Of Matchings.LinkFieldOperators))
  Private _selectedAccount As MoneyAccount
  ''' <summary>
  ''' Side terminals of all loaded accounts, kept so switching accounts needs no new query;
  ''' _sideTerminals holds only those of the selected account.
  ''' </summary>
  Private _allSideTerminals As List(Of SideTerminal)
  Private _sideTerminals As ObservableCollection(Of SideTerminal)
  Private _selectedSideTerminal As SideTerminal
  ''' <summary>
  ''' Matchings of all loaded accounts; _matchings wraps only the selected account's entries in
  ''' EditMatchingViewModel instances.
  ''' </summary>
  Private _allMatchings As List(Of Matching) = New List(Of Matching)
  Private _matchings As New ObservableCollection(Of EditMatchingViewModel)
  Private _selectedMatching As EditMatchingViewModel
  ''' <summary>
  ''' Business ids, department ids and visibility come from the services at construction and limit
  ''' every query made by the Get* functions.
  ''' </summary>
  Private ReadOnly _businessIds As IEnumerable(Of Guid)
  Private ReadOnly _departmentIds As IEnumerable(Of Guid)
  Private ReadOnly _visibility As Sichtbarkeitslevel
  Private ReadOnly _editCategoriesCommand As IEditCategoriesCommand
  Private ReadOnly _editGroupCommand As IEditGroupsCommand
  Private ReadOnly _editTypesCommand As IEditTypesCommand
  ''' <summary>
  ''' Side terminals created since the last save; DeleteSelectedSideTerminal uses this list to
  ''' choose between a repository delete and a soft delete.
  ''' </summary>
  Private _newSideTerminals As New List(Of SideTerminal)
  Private _hasUnsavedChanges As Boolean

#End Region ' "Fields"

#Region "Constructors"

  ''' <summary>
  ''' Only the repository is required; with no services the filters are empty arrays, the visibility
  ''' is the enum's default value, the exception handler is Nothing and errors in the async loaders
  ''' are swallowed.
  ''' </summary>
  Public Sub New(repository As ICashbookUnitOfWork, Optional services As IServicesFactory = Nothing,
                 Optional commands As ICashbookModuleCommandsFactory = Nothing)
    If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))

    _repository = repository
    _exceptionHandler = services?.GetExceptionHandler
    _businessIds = If(services?.GetFilterResolver?.GetBusinesses, New Guid() {})
    _departmentIds = If(services?.GetFilterResolver?.GetDepartments, New Guid() {})
    ' GetValueOrDefault turns a missing provider into the default value of Sichtbarkeitslevel
    ' instead of throwing.
    _visibility = (services?.GetEnvironmentProvider?.GetVisibilityLevel).GetValueOrDefault
    _editCategoriesCommand = commands?.GetEditCategoriesCommand
    _editGroupCommand = commands?.GetEditGroupsCommand
    _editTypesCommand = commands?.GetEditTypesCommand

    ' With no names service, the name selector passed to CreateList evaluates to Nothing through
    ' the null-conditional call.
    Dim enumNames As IEnumNamesService = services?.GetEnumNamesService
    _visibilityLevels = NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(x) enumNames?.GetName(x), Function(x) CInt(x.Value))
    _dayCloseTypes = NameValuePair(Of GeldkontoAbschlussTypen).CreateList(Function(x) enumNames?.GetName(x), Function(x) CInt(x.Value))
    _finalStockTypes = NameValuePair(Of GeldkontoEndbestandTypen).CreateList(Function(x) enumNames?.GetName(x), Function(x) CInt(x.Value))
    _terminalCloseTypes = NameValuePair(Of GeldkontoKassensturzTypen).CreateList(Function(x) enumNames?.GetName(x), Function(x) CInt(x.Value))
    _AccountOperators = NameValuePair(Of Matchings.AccountOperators).CreateList(Function(x) enumNames?.GetName(x), Function(x) CInt(x.Value))
    _AccountCategoryOperators = NameValuePair(Of Matchings.LinkFieldOperators).CreateList(Function(x) enumNames?.GetName(x), Function(x) CInt(x.Value))
    ' ToList gives the group operators their own list instance, filled with the same entries that
    ' were built for the category operators.
    _AccountGroupOperators = AccountCategoryOperators.ToList
  End Sub

#End Region ' "Constructors"

#Region "MoneyAccounts"

  Public Property Accounts As ObservableCollection(Of MoneyAccount)
    Get
      Return _accounts
    End Get
    Set
      ' Assigning a new collection selects its first account, which runs the whole SelectedAccount
      ' cascade; an empty collection or Nothing leaves no account selected.
      If Equals(_accounts, value) Then Return
      _accounts = value
      OnPropertyChanged(NameOf(Accounts))
      SelectedAccount = value?.FirstOrDefault
    End Set
  End Property

  Public Property Types As List(Of Type)
    Get
      Return _types
    End Get
    Private Set
      If Equals(_types, value) Then Return
      ' The account's type id is read before the list is swapped and written back afterwards, so
      ' the selection survives reloads such as the one in ManageTypesAsync; if the id is
      ' unchanged, the AccountType setter returns early.
      Dim selectedTypeGuid = AccountType
      _types = value
      OnPropertyChanged(NameOf(Types))
      AccountType = selectedTypeGuid
    End Set
  End Property

  Public Property Categories As List(Of Category)
    Get
      Return _categories
    End Get
    Private Set
      If Equals(_categories, value) Then Return
      _categories = value
      OnPropertyChanged(NameOf(Categories))
    End Set
  End Property

  Public Property Groups As List(Of Group)
    Get
      Return _groups
    End Get
    Private Set
      If Equals(_groups, value) Then Return
      _groups = value
      OnPropertyChanged(NameOf(Groups))
    End Set
  End Property

  Public Property VisibilityLevels As List(Of NameValuePair(Of Sichtbarkeitslevel))
    Get
      Return _visibilityLevels
    End Get
    Private Set
      If Equals(_visibilityLevels, value) Then Return
      _visibilityLevels = value
      OnPropertyChanged(NameOf(VisibilityLevels))
    End Set
  End Property

  Public Property DayCloseTypes As List(Of NameValuePair(Of GeldkontoAbschlussTypen))
    Get
      Return _dayCloseTypes
    End Get
    Private Set
      If Equals(_dayCloseTypes, value) Then Return
      _dayCloseTypes = value
      OnPropertyChanged(NameOf(DayCloseTypes))
    End Set
  End Property

  Public Property FinalStockTypes As List(Of NameValuePair(Of GeldkontoEndbestandTypen))
    Get
      Return _finalStockTypes
    End Get
    Private Set
      If Equals(_finalStockTypes, value) Then Return
      _finalStockTypes = value
      OnPropertyChanged(NameOf(FinalStockTypes))
    End Set
  End Property

  Public Property TerminalCloseTypes As List(Of NameValuePair(Of GeldkontoKassensturzTypen))
    Get
      Return _terminalCloseTypes
    End Get
    Private Set
      If Equals(_terminalCloseTypes, value) Then Return
      _terminalCloseTypes = value
      OnPropertyChanged(NameOf(TerminalCloseTypes))
    End Set
  End Property

  Public Property Businesses As List(Of Business)
    Get
      Return _businesses
    End Get
    Private Set
      If Equals(_businesses, value) Then Return
      _businesses = value
      OnPropertyChanged(NameOf(Businesses))
    End Set
  End Property

  Public Property Departments As List(Of Department)
    Get
      Return _departments
    End Get
    Private Set
      If Equals(_departments, value) Then Return
      _departments = value
      OnPropertyChanged(NameOf(Departments))
    End Set
  End Property

  ''' <summary>
  ''' Keeps departments that carry Guid.Empty (the "Alle" entry from GetDepartments) or the
  ''' account's business, in their loaded order. Example: with business B1, "Alle" {Empty}, D1 {B1}
  ''' and D2 {B2} yield "Alle" and D1. The department id is read first and written back afterwards.
  ''' Because that id is unchanged, the setter returns early and the account keeps its DepartmentUID
  ''' even when that department is filtered out.
  ''' </summary>
  Private Sub SetDepartments()
    Dim selectedDepartment = AccountDepartment
    ' If LoadDataAsync has not yet stored the departments, an empty array is filtered, so
    ' Departments becomes an empty list rather than Nothing.
    Departments = If(_availableDepartments, New Department() {}).Where(Function(x) x.Businesses.Contains(Guid.Empty) OrElse x.Businesses.Contains(AccountBusiness)).Select(Function(x) x).ToList
    AccountDepartment = selectedDepartment
  End Sub

  Public ReadOnly Property AccountCategories As IList(Of Category)
    Get
      Return _accountCategories
    End Get
  End Property

  Public ReadOnly Property AccountGroups As IList(Of Group)
    Get
      Return _accountGroups
    End Get
  End Property

  Public ReadOnly Property CostCenters As ObservableCollection(Of CostCenter)
    Get
      Return _costCenters
    End Get
  End Property

  ''' <summary>
  ''' The ObservableCollection instance is kept and refilled, so bindings to CostCenters stay
  ''' attached. Centers tagged with Guid.Empty appear for every business, and passing Guid.Empty
  ''' keeps only those.
  ''' </summary>
  Private Sub SetCostCenters(businessId As Guid)
    _costCenters.Clear()
    For Each center In _allCostCenters
      If center.BusinessIds.Contains(Guid.Empty) OrElse center.BusinessIds.Contains(businessId) Then
        _costCenters.Add(center)
      End If
    Next
  End Sub

  Public ReadOnly Property AccountOperators As IList(Of NameValuePair(Of Matchings.AccountOperators))
    Get
      Return _AccountOperators
    End Get
  End Property

  Public ReadOnly Property AccountCategoryOperators As IList(Of NameValuePair(Of Matchings.LinkFieldOperators))
    Get
      Return _AccountCategoryOperators
    End Get
  End Property

  Public ReadOnly Property AccountGroupOperators As IList(Of NameValuePair(Of Matchings.LinkFieldOperators))
    Get
      Return _AccountGroupOperators
    End Get
  End Property

  Public Property SelectedAccount As MoneyAccount
    Get
      Return _selectedAccount
    End Get
    Set
      ' The field is set before the notifications and rebuilds, because every Account* getter,
      ' SetDepartments, SetSideTerminals and the later calls all read _selectedAccount.
      If Equals(_selectedAccount, value) Then Return
      _selectedAccount = value
      OnPropertyChanged(NameOf(SelectedAccount))
      OnPropertyChanged(NameOf(AccountBusiness))
      OnPropertyChanged(NameOf(AccountCategory))
      OnPropertyChanged(NameOf(AccountColor))
      OnPropertyChanged(NameOf(AccountDayCloseType))
      OnPropertyChanged(NameOf(AccountDepartment))
      OnPropertyChanged(NameOf(AccountDocumentsFolder))
      OnPropertyChanged(NameOf(AccountFilesPrefix))
      OnPropertyChanged(NameOf(AccountFilesSuffix))
      OnPropertyChanged(NameOf(AccountFinalStockType))
      OnPropertyChanged(NameOf(AccountGroup))
      OnPropertyChanged(NameOf(AccountHasValidityEnd))
      OnPropertyChanged(NameOf(AccountMinimumStock))
      OnPropertyChanged(NameOf(AccountName))
      OnPropertyChanged(NameOf(AccountNumber))
      OnPropertyChanged(NameOf(AccountShortName))
      OnPropertyChanged(NameOf(AccountTerminalCloseType))
      OnPropertyChanged(NameOf(AccountType))
      OnPropertyChanged(NameOf(AccountValidFrom))
      OnPropertyChanged(NameOf(AccountValidTo))
      OnPropertyChanged(NameOf(AccountVisibilityLevel))
      OnPropertyChanged(NameOf(AccountWarningStock))
      OnPropertyChanged(NameOf(IsAccountSelected))
      ' The departments are filtered by the new account's business before the list of its side
      ' terminals, cost centers and matchings is rebuilt.
      SetDepartments()
      SetSideTerminals()
      ' With no account selected, only the cost centers tagged with Guid.Empty are listed.
      SetCostCenters(If(value?.BusinessUID, Guid.Empty))
      SetMatchings(value)
      ' CanAddMatching depends only on whether an account is selected, so it is raised on every
      ' selection change.
      OnPropertyChanged("CanAddMatching")
    End Set
  End Property

#End Region ' "MoneyAccounts"

#Region "MoneyAccounts"

  ''' <summary>
  ''' Each Account* property projects one field of the selected account. Getters return a neutral
  ''' default (Guid.Empty, -1, 0, Keiner, Jeder or Nothing) when no account is selected, and setters
  ''' do nothing then.
  ''' </summary>
  Public Property AccountBusiness As Guid
    Get
      Return If(_selectedAccount?.BusinessUID, Guid.Empty)
    End Get
    Set
      ' Changing the business refilters departments and cost centers, because both lists depend on
      ' it.
      If _selectedAccount Is Nothing OrElse _selectedAccount.BusinessUID = Value Then Return
      _selectedAccount.BusinessUID = Value
      OnMoneyAccountChanged(NameOf(AccountBusiness))
      SetDepartments()
      SetCostCenters(value)
    End Set
  End Property

  Public Property AccountCategory As Guid
    Get
      Return If(_selectedAccount?.CategoryUID, Guid.Empty)
    End Get
    Set
      ' The value goes through GetNullableGuid before comparing, because CategoryUID is nullable
      ' while the bound value is a plain Guid.
      Dim nullableValue = GetNullableGuid(Value)
      If _selectedAccount Is Nothing OrElse Not IsDifferent(_selectedAccount.CategoryUID, nullableValue) Then Return
      _selectedAccount.CategoryUID = nullableValue
      OnMoneyAccountChanged(NameOf(AccountCategory))
    End Set
  End Property

  Public Property AccountColor As Integer
    Get
      ' -1 is also the color given to new accounts and to the "Keiner" type entry.
      Return If(_selectedAccount?.Color, -1)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.Color = Value Then Return
      _selectedAccount.Color = Value
      OnMoneyAccountChanged(NameOf(AccountColor))
    End Set
  End Property

  Public Property AccountDayCloseType As GeldkontoAbschlussTypen
    Get
      ' The day close type is stored in the model's TerminalCloseType field.
      Return If(_selectedAccount?.TerminalCloseType, GeldkontoAbschlussTypen.Keiner)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.TerminalCloseType = Value Then Return
      _selectedAccount.TerminalCloseType = Value
      OnMoneyAccountChanged(NameOf(AccountDayCloseType))
    End Set
  End Property

  Public Property AccountDepartment As Guid
    Get
      Return If(_selectedAccount?.DepartmentUID, Guid.Empty)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.DepartmentUID = Value Then Return
      _selectedAccount.DepartmentUID = Value
      OnMoneyAccountChanged(NameOf(AccountDepartment))
    End Set
  End Property

  Public Property AccountDocumentsFolder As String
    Get
      Return _selectedAccount?.DocumentsFolder
    End Get
    Set
      ' Truncation happens before the comparison, so the comparison is made against the text that
      ' will actually be stored; the limit is 1024 here and 15 for prefix and suffix.
      Value = GetCuttedString(Value, 1024)
      If _selectedAccount Is Nothing OrElse String.Equals(_selectedAccount.DocumentsFolder, Value) Then Return
      _selectedAccount.DocumentsFolder = Value
      OnMoneyAccountChanged(NameOf(AccountDocumentsFolder))
    End Set
  End Property

  Public Property AccountFilesPrefix As String
    Get
      Return _selectedAccount?.FilesPrefix
    End Get
    Set
      Value = GetCuttedString(Value, 15)
      If _selectedAccount Is Nothing OrElse String.Equals(_selectedAccount.FilesPrefix, Value) Then Return
      _selectedAccount.FilesPrefix = Value
      OnMoneyAccountChanged(NameOf(AccountFilesPrefix))
    End Set
  End Property

  Public Property AccountFilesSuffix As String
    Get
      Return _selectedAccount?.FilesSuffix
    End Get
    Set
      Value = GetCuttedString(Value, 15)
      If _selectedAccount Is Nothing OrElse String.Equals(_selectedAccount.FilesSuffix, Value) Then Return
      _selectedAccount.FilesSuffix = Value
      OnMoneyAccountChanged(NameOf(AccountFilesSuffix))
    End Set
  End Property

  Public Property AccountFinalStockType As GeldkontoEndbestandTypen
    Get
      ' The final stock type is stored in the model's TerminalResultType field.
      Return If(_selectedAccount?.TerminalResultType, GeldkontoEndbestandTypen.Keiner)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.TerminalResultType = Value Then Return
      _selectedAccount.TerminalResultType = Value
      OnMoneyAccountChanged(NameOf(AccountFinalStockType))
    End Set
  End Property

  Public Property AccountGroup As Guid
    Get
      Return If(_selectedAccount?.GroupUID, Guid.Empty)
    End Get
    Set
      ' Guid.Empty, the id of the "Keine" entry from GetGroups, becomes a Nothing GroupUID. Any
      ' other id is wrapped as is.
      Dim nullableValue = If(Value <> Guid.Empty, New Guid?(Value), New Guid?)
      If _selectedAccount Is Nothing OrElse Not IsDifferent(_selectedAccount.GroupUID, nullableValue) Then Return
      _selectedAccount.GroupUID = nullableValue
      OnMoneyAccountChanged(NameOf(AccountGroup))
    End Set
  End Property

  Public Property AccountHasValidityEnd As Boolean
    Get
      Return If(_selectedAccount?.ValidUntil.HasValue, False)
    End Get
    Set
      ' The comparison uses the getter, so the setter only acts when the flag actually flips.
      If _selectedAccount Is Nothing OrElse AccountHasValidityEnd = Value Then Return
      If Value Then
        ' Turning the flag on sets today's date at midnight as the end date; turning it off clears
        ' ValidUntil. Both dependent properties are raised because each is derived from
        ' ValidUntil.
        _selectedAccount.ValidUntil = Date.Now.Date
      Else
        _selectedAccount.ValidUntil = Nothing
      End If
      OnMoneyAccountChanged(NameOf(AccountHasValidityEnd))
      OnMoneyAccountChanged(NameOf(AccountValidTo))
    End Set
  End Property

  Public Property AccountMinimumStock As Single
    Get
      Return If(_selectedAccount?.MinimumThreshold, 0)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.MinimumThreshold = Value Then Return
      _selectedAccount.MinimumThreshold = Value
      OnMoneyAccountChanged(NameOf(AccountMinimumStock))
    End Set
  End Property

  Public Property AccountName As String
    Get
      Return _selectedAccount?.Name
    End Get
    Set
      If _selectedAccount Is Nothing OrElse String.Equals(_selectedAccount.Name, Value) Then Return
      _selectedAccount.Name = Value
      OnMoneyAccountChanged(NameOf(AccountName))
    End Set
  End Property

  Public Property AccountNumber As Int32
    Get
      Return If(_selectedAccount?.AccountNumber, 0)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.AccountNumber = Value Then Return
      _selectedAccount.AccountNumber = Value
      OnMoneyAccountChanged(NameOf(AccountNumber))
    End Set
  End Property

  Public Property AccountShortName As String
    Get
      Return _selectedAccount?.Shortname
    End Get
    Set
      If _selectedAccount Is Nothing OrElse String.Equals(_selectedAccount.Shortname, Value) Then Return
      _selectedAccount.Shortname = Value
      OnMoneyAccountChanged(NameOf(AccountShortName))
    End Set
  End Property

  Public Property AccountTerminalCloseType As GeldkontoKassensturzTypen
    Get
      ' The terminal close type is stored in the model's TerminalEndType field.
      Return If(_selectedAccount?.TerminalEndType, GeldkontoKassensturzTypen.Keiner)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.TerminalEndType = Value Then Return
      _selectedAccount.TerminalEndType = Value
      OnMoneyAccountChanged(NameOf(AccountTerminalCloseType))
    End Set
  End Property

  Public Property AccountType As Guid
    Get
      Return If(_selectedAccount?.TypeUID, Guid.Empty)
    End Get
    Set
      Dim nullableValue = GetNullableGuid(Value)
      If _selectedAccount Is Nothing OrElse Not IsDifferent(_selectedAccount.TypeUID, nullableValue) Then Return
      _selectedAccount.TypeUID = nullableValue
      OnMoneyAccountChanged(NameOf(AccountType))
    End Set
  End Property

  Public Property AccountValidFrom As Date?
    Get
      Return _selectedAccount?.ValidFrom
    End Get
    Set
      If _selectedAccount Is Nothing OrElse Not IsDifferent(_selectedAccount.ValidFrom, Value) Then Return
      _selectedAccount.ValidFrom = Value
      OnMoneyAccountChanged(NameOf(AccountValidFrom))
    End Set
  End Property

  Public Property AccountValidTo As Date?
    Get
      Return _selectedAccount?.ValidUntil
    End Get
    Set
      If _selectedAccount Is Nothing OrElse Not IsDifferent(_selectedAccount.ValidUntil, Value) Then Return
      _selectedAccount.ValidUntil = Value
      OnMoneyAccountChanged(NameOf(AccountValidTo))
      ' Setting or clearing the end date can flip AccountHasValidityEnd, so that property is
      ' raised as well.
      OnMoneyAccountChanged(NameOf(AccountHasValidityEnd))
    End Set
  End Property

  Public Property AccountVisibilityLevel As Sichtbarkeitslevel
    Get
      Return If(_selectedAccount?.Visibility, Sichtbarkeitslevel.Jeder)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.Visibility = Value Then Return
      _selectedAccount.Visibility = Value
      OnMoneyAccountChanged(NameOf(AccountVisibilityLevel))
    End Set
  End Property

  Public Property AccountWarningStock As Single
    Get
      Return If(_selectedAccount?.WarningThreshold, 0)
    End Get
    Set
      If _selectedAccount Is Nothing OrElse _selectedAccount.WarningThreshold = Value Then Return
      _selectedAccount.WarningThreshold = Value
      OnMoneyAccountChanged(NameOf(AccountWarningStock))
    End Set
  End Property

  Public ReadOnly Property IsAccountSelected As Boolean
    Get
      Return _selectedAccount IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' Callers pass the property name explicitly. The caller must ensure an account is selected,
  ''' because the account is handed to MarkAsChanged as is; each setter checks this before calling.
  ''' </summary>
  Private Sub OnMoneyAccountChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
    _repository.MoneyAccounts.MarkAsChanged(_selectedAccount)
    OnPropertyChanged(propertyName)
    ' Every edit sets the unsaved flag, which is only reset by a successful save.
    HasUnsavedChanges = True
  End Sub

#End Region ' "MoneyAccounts"

#Region "SideAccounts"

  Public Property SideTerminals As ObservableCollection(Of SideTerminal)
    Get
      Return _sideTerminals
    End Get
    Private Set
      If Equals(_sideTerminals, value) Then Return
      _sideTerminals = value
      OnPropertyChanged(NameOf(SideTerminals))
      ' Each new collection selects its first terminal, or none if it is empty, so switching
      ' accounts never leaves a terminal of another account selected.
      SelectedSideTerminal = value?.FirstOrDefault
    End Set
  End Property

  Public Property SelectedSideTerminal As SideTerminal
    Get
      Return _selectedSideTerminal
    End Get
    Set
      If Equals(_selectedSideTerminal, value) Then Return
      _selectedSideTerminal = value
      OnPropertyChanged(NameOf(SelectedSideTerminal))
      OnPropertyChanged(NameOf(SideTerminalChangeMoney))
      OnPropertyChanged(NameOf(SideTerminalIsActive))
      OnPropertyChanged(NameOf(SideTerminalName))
      OnPropertyChanged(NameOf(IsSideTerminalSelected))
    End Set
  End Property

  Public Property SideTerminalChangeMoney As Decimal
    Get
      Return If(_selectedSideTerminal?.ChangeMoney, Decimal.Zero)
    End Get
    Set
      If _selectedSideTerminal Is Nothing OrElse _selectedSideTerminal.ChangeMoney = Value Then Return
      _selectedSideTerminal.ChangeMoney = Value
      OnSideAccountChanged(NameOf(SideTerminalChangeMoney))
    End Set
  End Property

  Public Property SideTerminalIsActive As Boolean
    Get
      Return If(_selectedSideTerminal?.IsActive, False)
    End Get
    Set
      If _selectedSideTerminal Is Nothing OrElse _selectedSideTerminal.IsActive = Value Then Return
      _selectedSideTerminal.IsActive = Value
      OnSideAccountChanged(NameOf(SideTerminalIsActive))
    End Set
  End Property

  Public Property SideTerminalName As String
    Get
      Return _selectedSideTerminal?.Name
    End Get
    Set
      If _selectedSideTerminal Is Nothing OrElse String.Equals(_selectedSideTerminal.Name, Value) Then Return
      _selectedSideTerminal.Name = Value
      OnSideAccountChanged(NameOf(SideTerminalName))
    End Set
  End Property

  Public ReadOnly Property IsSideTerminalSelected As Boolean
    Get
      Return _selectedSideTerminal IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' Same pattern as OnMoneyAccountChanged, but for the selected side terminal; its callers also
  ''' check that one is selected.
  ''' </summary>
  Private Sub OnSideAccountChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
    _repository.SideTerminals.MarkAsChanged(_selectedSideTerminal)
    OnPropertyChanged(propertyName)
    HasUnsavedChanges = True
  End Sub

  ''' <summary>
  ''' Always builds a new collection, so the SideTerminals setter sees a different instance and
  ''' resets the selection. Before LoadDataAsync has filled _allSideTerminals, the list is empty.
  ''' </summary>
  Private Sub SetSideTerminals()
    If _selectedAccount Is Nothing OrElse _allSideTerminals Is Nothing Then
      SideTerminals = New ObservableCollection(Of SideTerminal)
    Else
      Dim sideAccountsCollection = _allSideTerminals.Where(Function(x) x.MoneyAccountUID = _selectedAccount.AccountUID)
      SideTerminals = New ObservableCollection(Of SideTerminal)(sideAccountsCollection)
    End If
  End Sub

#End Region ' "SideAccounts"

#Region "Matchings"

  Public ReadOnly Property Matchings As ObservableCollection(Of EditMatchingViewModel)
    Get
      Return _matchings
    End Get
  End Property

  Public Property SelectedMatching As EditMatchingViewModel
    Get
      Return _selectedMatching
    End Get
    Set
      If Equals(_selectedMatching, value) Then Return
      _selectedMatching = value
      OnPropertyChanged(NameOf(CanDeleteMatching))
      OnPropertyChanged(NameOf(SelectedMatching))
    End Set
  End Property

  ''' <summary>
  ''' _matchings is cleared and refilled in place. Each entry wraps the shared Matching object and
  ''' reports edits back through OnMatchingChanged.
  ''' </summary>
  Private Sub SetMatchings(account As MoneyAccount)
    _matchings.Clear()
    If account Is Nothing Then Return
    For Each item In _allMatchings
      If item.MoneyAccountId = account.AccountUID Then
        _matchings.Add(New EditMatchingViewModel(item, AddressOf OnMatchingChanged))
      End If
    Next
  End Sub

  ''' <summary>
  ''' Invoked by EditMatchingViewModel when a wrapped matching is edited; unlike the account and
  ''' terminal paths, it also sets HasChanges.
  ''' </summary>
  Private Sub OnMatchingChanged(changedMatching As Matching)
    _repository.Matchings.MarkAsChanged(changedMatching)
    HasChanges = True
    HasUnsavedChanges = True
  End Sub

#End Region ' "Matchings"

#Region "Get data functions"

  ''' <summary>
  ''' Runs on a worker thread from LoadDataAsync; the tuple items are, in order, accounts,
  ''' businesses, departments, categories, groups and types.
  ''' </summary>
  Private Function GetData() As Tuple(Of ObservableCollection(Of MoneyAccount), List(Of Business), List(Of Department),
      List(Of Category), List(Of Group), List(Of Type))
    Return Tuple.Create(GetAccounts(), GetBusinesses(), GetDepartments(), GetCategories(), GetGroups(), GetTypes)
  End Function

  Private Function GetBusinesses() As List(Of Business)
    Return _repository.Businesses.GetBusinesses(_businessIds, False, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).
      ToList
  End Function

  Private Function GetDepartments() As List(Of Department)
    Dim collection As New List(Of Department)
    ' The "Alle" entry has id Guid.Empty and carries Guid.Empty as its business, so SetDepartments
    ' keeps it for every business. It stays first because it is added before the sorted rows.
    collection.Add(New Department() With {.Businesses = {Guid.Empty}, .DepartmentUID = Guid.Empty, .Name = "Alle"})
    collection.AddRange(_repository.Departments.GetDepartments(_departmentIds, False, False).OrderBy(Function(x) x.SortId).
      ThenBy(Function(x) x.Name).ToList)

    Return collection
  End Function

  Private Function GetTypes() As List(Of Type)
    Dim collection As New List(Of Type)
    ' The "Keiner" entry uses Guid.Empty, the id that AccountType returns for an account without a
    ' type, so such an account shows this entry.
    collection.Add(New Type() With {.Color = -1, .Name = "Keiner", .TypeUID = Guid.Empty})
    collection.AddRange(_repository.Types.GetTypes(TypTypen.GeldkontoMetadaten, False, Nothing).OrderBy(Function(x) x.SortId).
      ThenBy(Function(x) x.Name))

    Return collection
  End Function

  Private Function GetAccounts() As ObservableCollection(Of MoneyAccount)
    ' The query carries the business, department and visibility filters taken at construction;
    ' results are ordered by account number, then by name.
    Dim query As New DefaultMoneyAccountsQuery(_businessIds, _departmentIds, _visibility)
    Dim data = _repository.MoneyAccounts.GetAccounts(query).OrderBy(Function(x) x.AccountNumber).ThenBy(Function(x) x.Name)
    Return New ObservableCollection(Of MoneyAccount)(data)
  End Function

  Private Function GetCategories() As List(Of Category)
    Dim collection As New List(Of Category)
    ' The "Keine" entry is inserted before the sorted rows, so it always comes first; its
    ' Guid.Empty id matches an account without a category.
    collection.Add(New Category() With {.CategoryUID = System.Guid.Empty, .Name = "Keine", .ShortName = "K", .SortId = -1})
    collection.AddRange(_repository.Categories.GetCategories(KategorieTypen.Geldkonten, False).OrderBy(Function(x) x.SortId) _
      .ThenBy(Function(x) x.Name))
    Return collection
  End Function

  Private Function GetGroups() As List(Of Group)
    Dim collection As New List(Of Group)
    collection.Add(New Group() With {.GroupUID = System.Guid.Empty, .Name = "Keine", .ShortName = "K", .SortId = -1})
    collection.AddRange(_repository.Groups.GetGroups(GruppeTypen.GeldkontoMetadaten, False).OrderBy(Function(x) x.SortId) _
      .ThenBy(Function(x) x.Name))
    Return collection
  End Function

  ''' <summary>
  ''' Called with the ids of the loaded accounts only; the result is ordered by name, so
  ''' SetSideTerminals lists each account's terminals alphabetically.
  ''' </summary>
  Private Function GetSideTerminals(moneyAccounts As IEnumerable(Of Guid)) As List(Of SideTerminal)
    Return _repository.SideTerminals.GetSideTerminals(New DefaultSideTerminalsQuery(moneyAccounts, False, True)).
      OrderBy(Function(x) x.Name).ToList()
  End Function

#End Region ' "Get data functions"

#Region "Create and delete elements"

  Public ReadOnly Property CanAddMatching As Boolean
    Get
      Return _selectedAccount IsNot Nothing
    End Get
  End Property

  Public ReadOnly Property CanDeleteMatching As Boolean
    Get
      Return _selectedMatching IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' A new account defaults to the first loaded business, or Guid.Empty if there is none. It is
  ''' added to the repository rather than marked as changed.
  ''' </summary>
  Public Sub CreateNewMoneyAccount()
    Dim element As New MoneyAccount With {
        .BusinessUID = If(_businesses?.FirstOrDefault?.BusinessUID, Guid.Empty),
        .Name = "Neues Geldkonto",
        .Color = -1,
        .AccountUID = System.Guid.NewGuid
    }
    _repository.MoneyAccounts.Add(element)
    ' If nothing has been loaded yet, an empty collection is created first; its setter finds no
    ' account to select.
    If _accounts Is Nothing Then Accounts = New ObservableCollection(Of MoneyAccount)
    _accounts.Add(element)
    HasUnsavedChanges = True
    ' The account is selected last, so the cascade rebuilds its empty terminal and matching lists
    ' and its departments and cost centers.
    SelectedAccount = element
  End Sub

  Public Sub CreateNewSideTerminal()
    If _selectedAccount Is Nothing Then Return

    Dim element As New SideTerminal With {
        .MoneyAccountUID = _selectedAccount.AccountUID,
        .Name = "Neue Nebenkasse",
        .SideTerminalUID = System.Guid.NewGuid
    }
    ' The terminal goes into four places: the repository, the master list (so it reappears when
    ' the account is selected again), _newSideTerminals (so deleting it before a save removes it
    ' from the repository) and the visible list.
    _repository.SideTerminals.Add(element)
    _allSideTerminals.Add(element)
    _newSideTerminals.Add(element)
    _sideTerminals.Add(element)
    HasUnsavedChanges = True
    SelectedSideTerminal = element
  End Sub

  Public Sub DeleteSelectedSideTerminal()
    If _selectedSideTerminal Is Nothing Then Return

    ' A terminal that has never been saved is deleted from the repository. A saved one is marked
    ' IsDeleted and tracked as changed, so the next save stores the soft delete.
    If _newSideTerminals.Contains(_selectedSideTerminal) Then
      _repository.SideTerminals.Delete(_selectedSideTerminal)
    Else
      _selectedSideTerminal.IsDeleted = True
      _repository.SideTerminals.MarkAsChanged(_selectedSideTerminal)
    End If
    _allSideTerminals?.Remove(_selectedSideTerminal)
    _sideTerminals?.Remove(_selectedSideTerminal)
    HasUnsavedChanges = True
    ' After removal the first remaining terminal is selected, or none if the list is empty.
    SelectedSideTerminal = _sideTerminals?.FirstOrDefault
  End Sub

  Public Sub AddMatching()
    If Not CanAddMatching Then Return
    ' The new matching belongs to the selected account. It is stored in the master list as well as
    ' the visible list, so it survives switching accounts before a save. It is not selected
    ' automatically.
    Dim element As New Matching With {
      .Id = Guid.NewGuid(),
      .MoneyAccountId = _selectedAccount.AccountUID
    }
    _repository.Matchings.Add(element)
    HasChanges = True
    HasUnsavedChanges = True
    _allMatchings.Add(element)
    _matchings.Add(New EditMatchingViewModel(element, AddressOf OnMatchingChanged))
  End Sub

  Public Sub DeleteSelectedMatching()
    If Not CanDeleteMatching Then Return
    ' The view model is kept in a local, because removing it from _matchings can change
    ' _selectedMatching before the check below.
    Dim selectedViewModel = _selectedMatching
    _repository.Matchings.Delete(selectedViewModel.Matching)
    HasChanges = True
    HasUnsavedChanges = True
    _allMatchings.Remove(selectedViewModel.Matching)
    _matchings.Remove(selectedViewModel)
    ' The selection is reset to the first remaining matching only if nothing else has already
    ' changed it during the removal.
    If Equals(_selectedMatching, selectedViewModel) Then
      SelectedMatching = _matchings.FirstOrDefault
    End If
  End Sub

#End Region ' "Create and delete elements"

#Region "IEditBookingsPatternsModule"

  Public Property HasUnsavedChanges As Boolean
    Get
      Return _hasUnsavedChanges
    End Get
    Set
      ' Only real transitions are handled. Setting False calls ClearChanges on the account and
      ' side terminal repositories and empties _newSideTerminals: after a save, those terminals
      ' exist and must be soft-deleted from then on.
      If Not _hasUnsavedChanges = Value Then
        _hasUnsavedChanges = Value
        If Not Value Then
          _repository.MoneyAccounts.ClearChanges()
          _repository.SideTerminals.ClearChanges()
          _newSideTerminals.Clear()
        End If
        OnPropertyChanged(NameOf(HasUnsavedChanges))
      End If
    End Set
  End Property

  ''' <summary>
  ''' Lädt die benötigten Metadaten für die Matchings asynchron.
  ''' </summary>
  Public Async Function LoadMatchingMetadataAsync() As Task
    ' The busy counter is raised inside Try and lowered in Finally, so it stays balanced even when
    ' loading fails.
    Try
      BusyOperations += 1
      Dim data = Await Task.Run(Function()
                                  ' These are the category and group kinds used by matchings
                                  ' (Konto), not the Geldkonten kinds listed in Categories and
                                  ' Groups.
                                  Dim categoryList = _repository.Categories.GetCategories(KategorieTypen.Konto, False).
                                    OrderBy(Function(cat) cat.SortId).ThenBy(Function(cat) cat.Name).ToList()

                                  Dim groupList = _repository.Groups.GetGroups(GruppeTypen.Konto, False).
                                    OrderBy(Function(grp) grp.SortId).ThenBy(Function(grp) grp.Name).ToList()

                                  Return New With {
                            .Categories = categoryList,
                            .Groups = groupList
                          }
                                End Function)

      _accountCategories = data.Categories
      _accountGroups = data.Groups
      With Me
        ' Only the master list is replaced; the visible CostCenters collection is refilled by
        ' SetCostCenters on the next account selection or business change.
        ._allCostCenters = (Await _repository.CostCenters.GetCostCentersAsync(._businessIds)).
          OrderBy(Function(x) x.Name).ToList()
      End With
      OnPropertyChanged(NameOf(AccountCategories))
      OnPropertyChanged(NameOf(AccountGroups))
    Catch e As Exception
      _exceptionHandler?.HandleException("Fehler beim Laden der Metadaten für Matchings", e, "LoadMatchingMetadataAsync")
    Finally
      BusyOperations -= 1
    End Try
  End Function

  ''' <summary>
  ''' Lädt die erforderlichen Daten asynchron.
  ''' </summary>
  Public Async Function LoadDataAsync() As Task
    ' A load already running makes this call return immediately without reloading.
    If IsBusy Then Return

    Try
      BusyOperations += 1

      Dim data = Await Task.Run(Function() GetData())

      ' Lookup lists are assigned first, so the Types setter keeps the selected type and the lists
      ' are ready before accounts appear.
      Types = data.Item6
      Groups = data.Item5
      Categories = data.Item4
      _availableDepartments = data.Item3
      Businesses = data.Item2
      ' A HashSet of the loaded account ids limits the side terminal and matching queries to
      ' accounts that this view shows.
      Dim ids = New HashSet(Of Guid)(data.Item1.Select(Function(x) x.AccountUID))
      Dim loadedSideTerminals = Await Task.Run(Function() GetSideTerminals(ids))
      With Me
        ._allSideTerminals = loadedSideTerminals
      End With
      ' Alle benötigten Daten in einem Schritt laden und danach Queries ausführen
      With Me
        ._allMatchings.Clear()
        ._allMatchings.AddRange(Await .GetMatchings(ids))
      End With
      ' Accounts is assigned last, because its setter selects the first account, and
      ' SetDepartments, SetSideTerminals and SetMatchings then read the lists stored above.
      Accounts = data.Item1
    Catch e As Exception
      ' On failure the previous accounts stay in place and the error goes to the exception
      ' handler, if one was supplied.
      _exceptionHandler?.HandleException("Fehler beim Laden der Geldkonten", e, "LoadDataAsync")
    Finally
      BusyOperations -= 1
    End Try
  End Function

  Private Async Function GetMatchings(moneyAccounts As IEnumerable(Of Guid)) As Task(Of IList(Of Matching))
    Return Await _repository.Matchings.GetMoneyAccountMatchingsAsync(moneyAccounts)
  End Function

  ''' <summary>
  ''' Bearbeitet die Kategorien.
  ''' </summary>
  Public Async Function ManageCategoriesAsync() As Task
    ' Without a command, or when the dialog returns False, nothing is reloaded. Otherwise the
    ' Geldkonten categories are fetched again on a worker thread.
    If Not If(_editCategoriesCommand?.EditCategories(KategorieTypen.Geldkonten), False) Then Return

    Try
      IsBusy = True
      Dim data = Await Task.Factory.StartNew(Function() GetCategories())
      Categories = data
    Catch e As Exception
      _exceptionHandler?.HandleException("Fehler beim Laden der Kategorien", e, "ManageCategoriesAsync")
    Finally
      IsBusy = False
    End Try
  End Function

  ''' <summary>
  ''' Bearbeitet die Gruppen.
  ''' </summary>
  Public Async Function ManageGroupsAsync() As Task
    ' Same flow as ManageCategoriesAsync. The Groups setter does not restore a selection, so only
    ' the list is replaced.
    If Not If(_editGroupCommand?.EditGroups(GruppeTypen.GeldkontoMetadaten), False) Then Return

    Try
      IsBusy = True
      Dim data = Await Task.Factory.StartNew(Function() GetGroups())
      Groups = data
    Catch e As Exception
      _exceptionHandler?.HandleException("Fehler beim Laden der Gruppen", e, "ManageGroupsAsync")
    Finally
      IsBusy = False
    End Try
  End Function

  ''' <summary>
  ''' Bearbeitet die Typen.
  ''' </summary>
  Public Async Function ManageTypesAsync() As Task
    ' Reloading through the Types setter writes back the account's type id, as described there.
    If Not If(_editTypesCommand?.EditTypes(TypTypen.GeldkontoMetadaten), False) Then Return

    Try
      IsBusy = True
      Dim data = Await Task.Factory.StartNew(Function() GetTypes())
      Types = data
    Catch e As Exception
      _exceptionHandler?.HandleException("Fehler beim Laden der Typen", e, "ManageTypesAsync")
    Finally
      IsBusy = False
    End Try
  End Function

  ''' <summary>
  ''' Speichert die geänderten Daten.
  ''' </summary>
  Public Async Function SaveDataAsync() As Task
    Try
      IsBusy = True

      ' All pending account, side terminal and matching changes are committed in one SaveChanges
      ' call on a worker thread.
      Await Task.Factory.StartNew(Sub() _repository.SaveChanges())

      ' Reached only when saving succeeds; after an exception the flag stays True, so the changes
      ' can be saved again.
      HasUnsavedChanges = False
    Catch e As Exception
      _exceptionHandler?.HandleException("Fehler beim Speichern der Geldkonten", e, "SaveDataAsync")
    Finally
      IsBusy = False
    End Try
  End Function

#End Region ' "IEditBookingsPatternsModule"

End Class
End Namespace
