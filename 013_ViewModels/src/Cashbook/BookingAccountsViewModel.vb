' Provides an editor view model for cashbook booking accounts. LoadDataAsync loads the accounts
' and every lookup list on a background task and then assigns them to bindable properties. The
' flat Account* properties read and write the fields of SelectedAccount. Each real change goes
' through OnAccountChanged, which marks the entity in the unit of work and sets HasUnsavedChanges.
' The lookup edit methods run an injected command, reload the affected list and put the account's
' choice back. SaveDataAsync persists through the unit of work, clears the change flag and its
' tracked changes, and sends a notification through the messages client.
Imports DevExpressHelpers
Imports ExtensionMethods
Imports Models.Common
Imports HumanResourcesEnums
Imports ViewModels.Cashbook.Commands
Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports ViewModels.Services
Imports Models.Assignment
Imports Models.Cashbook
Imports ViewModels.Common
Imports System.Runtime.CompilerServices
Imports NodaTime
Imports BookingAccount = Models.Cashbook.BookingAccount

Namespace Cashbook
  ''' <summary>
  ''' Dispose releases only the messages client. The repository and the services passed to the
  ''' constructor are not disposed by this class.
  ''' </summary>
  Public Class BookingAccountsViewModel
    Inherits ViewModelBase
    Implements IDisposable

#Region "Fields"

    ''' <summary>
    ''' This is the only dependency checked for null. Every read of accounts or lookups, every
    ''' change mark and the final save go through it.
    ''' </summary>
    Private _repository As ICashbookUnitOfWork
    ''' <summary>
    ''' This is Nothing when no services factory is given. Every call on it uses ?., so a caught
    ''' load or save error then ends in the catch block with no further action.
    ''' </summary>
    Private _exceptionHandler As IExceptionHandler
    Private _localizationService As IViewModelStringsService
    Private _accounts As ObservableCollection(Of BookingAccount)

    Private _messagesClient As ICashbookMessagesClient

    ''' <summary>
    ''' The visibility level and the company filter are fixed at construction and passed to every
    ''' account query. The company filter also goes to the company query.
    ''' </summary>
    Private _visibility As Sichtbarkeitslevel
    Private _filterCompanies As IEnumerable(Of Guid)

#End Region

#Region "Constructor"

    Public Sub New(repository As ICashbookUnitOfWork,
                   Optional services As IServicesFactory = Nothing,
                   Optional commands As ICashbookModuleCommandsFactory = Nothing,
                   Optional messagesClient As ICashbookMessagesClient = Nothing)

      _repository = ArgumentNull(repository)
      _exceptionHandler = services?.GetExceptionHandler
      _localizationService = services?.GetLocalizationService
      ' If the services factory or its environment provider is missing, the If falls back to the
      ' enum's default value.
      _visibility = If(services?.GetEnvironmentProvider?.GetVisibilityLevel, Nothing)
      ' An empty array stands in when no filter resolver is available, so the queries always
      ' receive a sequence.
      _filterCompanies = If(services?.GetFilterResolver?.GetCompanies, {})

      _messagesClient = messagesClient

      ' Each command may be Nothing. SetSymbol and the lookup edit methods then return at once
      ' without doing anything.
      _selectSymbolCommand = commands?.GetSymbolCommand
      _editCategoriesCommand = commands?.GetEditCategoriesCommand
      _editGroupsCommand = commands?.GetEditGroupsCommand
      _editLorvatorAccountsCommand = commands?.GetEditLorvatorAccountsCommand
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Only the class can replace this collection. CreateNew adds to the existing instance in place
    ''' instead of swapping it.
    ''' </summary>
    Public Property Accounts As ObservableCollection(Of BookingAccount)
      Get
        Return _accounts
      End Get
      Private Set(value As ObservableCollection(Of BookingAccount))
        If Not Object.Equals(_accounts, value) Then
          _accounts = value
          OnPropertyChanged()
          ' Replacing the collection always moves the selection. A loaded list of three accounts
          ' selects the first one, which is the lowest account number. An empty list or Nothing
          ' clears the selection, and the Account* getters then return their defaults.
          SelectedAccount = If(value Is Nothing, Nothing, value.FirstOrDefault)
        End If
      End Set
    End Property

    Private _categories As List(Of Category) = New List(Of Category)
    Public Property Categories As List(Of Category)
      Get
        Return _categories
      End Get
      Private Set(value As List(Of Category))
        If Not Object.Equals(_categories, value) Then
          _categories = value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private _companies As List(Of Company) = New List(Of Company)
    Public Property Companies As List(Of Company)
      Get
        Return _companies
      End Get
      Set(value As List(Of Company))
        If Not Object.Equals(_companies, value) Then
          _companies = value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private _dayReportGroups As List(Of [Group]) = New List(Of [Group])
    ''' <summary>
    ''' Unlike the other lookup setters, this one keeps the account's day report group itself. A
    ''' bound selector may clear the value while the list is replaced. Writing the saved id back
    ''' afterwards restores it through the normal setter, and if the value had been cleared, that
    ''' write marks the account changed again.
    ''' </summary>
    Public Property DayReportGroups As List(Of [Group])
      Get
        Return _dayReportGroups
      End Get
      Set(value As List(Of [Group]))
        If Not Object.Equals(_dayReportGroups, value) Then
          Dim tempUid = AccountDayReportGroup
          _dayReportGroups = value
          OnPropertyChanged()
          AccountDayReportGroup = tempUid
        End If
      End Set
    End Property

    Private _lorvatorAccounts As List(Of LorvatorAccount) = New List(Of LorvatorAccount)

    Public Property LorvatorAccounts As List(Of LorvatorAccount)
      Get
        Return _lorvatorAccounts
      End Get
      Set(value As List(Of LorvatorAccount))
        If Not Object.Equals(_lorvatorAccounts, value) Then
          ' The counter is raised while the list is swapped. A selector bound to
          ' AccountLorvatorAccountId may write back a value when the notification below fires,
          ' and the raised counter makes the setter ignore that write. Without it, the write could
          ' change the account's assignment and mark it as having unsaved changes. Because the
          ' counter is an integer, nested suppressions work, but every increment needs its
          ' matching decrement.
          SuppressLorvatorAccountChanged += 1
          _lorvatorAccounts = value
          OnPropertyChanged()
          OnPropertyChanged(NameOf(AccountLorvatorAccountId))
          SuppressLorvatorAccountChanged -= 1
        End If
      End Set
    End Property

    Private _groups As List(Of [Group]) = New List(Of [Group])
    Public Property Groups As List(Of [Group])
      Get
        Return _groups
      End Get
      Private Set(value As List(Of [Group]))
        If Not Object.Equals(_groups, value) Then
          _groups = value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private _accountTypes As List(Of NameValuePair(Of BuchungsTypen)) = New List(Of NameValuePair(Of BuchungsTypen))
    Public Property AccountTypes As List(Of NameValuePair(Of BuchungsTypen))
      Get
        Return _accountTypes
      End Get
      Private Set(value As List(Of NameValuePair(Of BuchungsTypen)))
        If Not Object.Equals(_accountTypes, value) Then
          _accountTypes = value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private _tageslosungen As List(Of NameValuePair(Of KontoTageslosungen)) = New List(Of NameValuePair(Of KontoTageslosungen))
    Public Property Tageslosungen As List(Of NameValuePair(Of KontoTageslosungen))
      Get
        Return _tageslosungen
      End Get
      Private Set(value As List(Of NameValuePair(Of KontoTageslosungen)))
        If Not Object.Equals(_tageslosungen, value) Then
          _tageslosungen = value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private _visibilityLevels As List(Of NameValuePair(Of Sichtbarkeitslevel)) = New List(Of NameValuePair(Of Sichtbarkeitslevel))
    Public Property VisibilityLevels As List(Of NameValuePair(Of Sichtbarkeitslevel))
      Get
        Return _visibilityLevels
      End Get
      Private Set(value As List(Of NameValuePair(Of Sichtbarkeitslevel)))
        If Not Object.Equals(_visibilityLevels, value) Then
          _visibilityLevels = value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private _inEvaluations As List(Of NameValuePair(Of Auswertungsberücksichtigungen)) = New List(Of NameValuePair(Of Auswertungsberücksichtigungen))
    Public Property InEvaluations As List(Of NameValuePair(Of Auswertungsberücksichtigungen))
      Get
        Return _inEvaluations
      End Get
      Private Set(value As List(Of NameValuePair(Of Auswertungsberücksichtigungen)))
        If Not Object.Equals(_inEvaluations, value) Then
          _inEvaluations = value
          OnPropertyChanged()
        End If
      End Set
    End Property

    Private _selectedAccount As BookingAccount
    ''' <summary>
    ''' Every Account* property reads from the selected account. This setter therefore raises a
    ''' notification for each of them so that bindings re-read from the new account. A new Account*
    ''' property must be added to this list, or its control keeps showing the previous account.
    ''' Changing the selection alone does not set HasUnsavedChanges.
    ''' </summary>
    Public Property SelectedAccount As BookingAccount
      Get
        Return _selectedAccount
      End Get
      Set(value As BookingAccount)
        If Not Object.Equals(_selectedAccount, value) Then
          _selectedAccount = value

          OnPropertyChanged()
          OnPropertyChanged(NameOf(AccountDATEVAccount))
          OnPropertyChanged(NameOf(AccountDATEVTaxKey))
          OnPropertyChanged(NameOf(AccountCategory))
          OnPropertyChanged(NameOf(AccountCompany))
          OnPropertyChanged(NameOf(AccountDayReportGroup))
          OnPropertyChanged(NameOf(AccountDefaultType))
          OnPropertyChanged(NameOf(AccountDefaultAmount))
          OnPropertyChanged(NameOf(AccountExportNumber))
          OnPropertyChanged(NameOf(AccountLorvatorAccountId))
          OnPropertyChanged(NameOf(AccountGroup))
          OnPropertyChanged(NameOf(AccountImportNumber))
          OnPropertyChanged(NameOf(AccountInEvaluations))
          OnPropertyChanged(NameOf(AccountIsActive))
          OnPropertyChanged(NameOf(AccountName))
          OnPropertyChanged(NameOf(AccountNumber))
          OnPropertyChanged(NameOf(AccountShortName))
          OnPropertyChanged(NameOf(AccountTageslosung))
          OnPropertyChanged(NameOf(AccountTax))
          OnPropertyChanged(NameOf(AccountTaxAccount))
          OnPropertyChanged(NameOf(AccountVisibilityLevel))
          OnPropertyChanged(NameOf(AccountSymbolUID))
          OnPropertyChanged(NameOf(AccountSymbol))
          OnPropertyChanged(NameOf(IsAccountSelected))
        End If

      End Set
    End Property

    ''' <summary>
    ''' All the Account* properties follow the same pattern. The getter returns a neutral value such
    ''' as 0, Nothing or Guid.Empty when nothing is selected. The setter ignores the write when
    ''' there is no selection or the value is unchanged, so OnAccountChanged runs only on a real
    ''' edit.
    ''' </summary>
    Public Property AccountDATEVAccount As Integer
      Get
        Return If(_selectedAccount Is Nothing, 0, _selectedAccount.DATEVAccount)
      End Get
      Set(value As Integer)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.DATEVAccount <> value Then
          _selectedAccount.DATEVAccount = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountDATEVTaxKey As Integer
      Get
        Return If(_selectedAccount Is Nothing, 0, _selectedAccount.DATEVTaxKey)
      End Get
      Set(value As Integer)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.DATEVTaxKey <> value Then
          _selectedAccount.DATEVTaxKey = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountCategory As Guid
      Get
        ' A CategoryUID of Nothing is shown as Guid.Empty. This matches the placeholder entry that
        ' GetCategories puts first, so an account without a category selects that entry.
        Return If(_selectedAccount?.CategoryUID, Guid.Empty)
      End Get
      Set(value As Guid)
        Dim nullableValue = GetNullableGuid(value)
        If _selectedAccount IsNot Nothing AndAlso IsDifferent(_selectedAccount.CategoryUID, nullableValue) Then
          _selectedAccount.CategoryUID = nullableValue
          OnAccountChanged()
          ' The display color and name are copied from the matching lookup entry. Choosing
          ' Guid.Empty matches the placeholder, which gives a color of -1 and the localized
          ' no-category name. An id that is not in the list gives -1 and Nothing.
          Dim category As Models.Common.Category = _categories?.FirstOrDefault(Function(x) x.CategoryUID = value)
          _selectedAccount.CategoryColor = If(category?.Color, -1)
          _selectedAccount.CategoryName = category?.Name
        End If
      End Set
    End Property

    Public Property AccountCompany As Guid
      Get
        ' CompanyUID is not nullable. Guid.Empty here corresponds to the all-businesses entry that
        ' GetCompanies adds at the top of its list.
        Return If(_selectedAccount Is Nothing, Guid.Empty, _selectedAccount.CompanyUID)
      End Get
      Set(value As Guid)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.CompanyUID <> value Then
          _selectedAccount.CompanyUID = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountDayReportGroup As Guid
      Get
        ' A DayReportGroupUID of Nothing maps to Guid.Empty, the id of the first entry from
        ' GetDayReportGroups.
        Return If(_selectedAccount?.DayReportGroupUID, Guid.Empty)
      End Get

      Set(value As Guid)
        Dim nullableValue = GetNullableGuid(value)
        If _selectedAccount IsNot Nothing AndAlso IsDifferent(_selectedAccount.DayReportGroupUID, nullableValue) Then
          _selectedAccount.DayReportGroupUID = nullableValue
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountDefaultType As BuchungsTypen
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.DefaultType)
      End Get
      Set(value As BuchungsTypen)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.DefaultType <> value Then
          _selectedAccount.DefaultType = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountDefaultAmount As Single
      Get
        Return If(_selectedAccount Is Nothing, 0, _selectedAccount.DefaultAmount)
      End Get
      Set(value As Single)
        ' The value is rounded before the comparison. If 3.14 is stored and 3.14159 is entered,
        ' the rounded value equals the stored one, so nothing is marked changed.
        value = Math.Round(value, 2)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.DefaultAmount <> value Then
          _selectedAccount.DefaultAmount = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountExportNumber As Integer
      Get
        Return If(_selectedAccount Is Nothing, 0, _selectedAccount.ExportId)
      End Get
      Set(value As Integer)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.ExportId <> value Then
          _selectedAccount.ExportId = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountLorvatorAccountId As Guid
      Get
        ' Guid.Empty matches the placeholder that GetLorvatorAccounts adds first, so an account
        ' without an assignment selects that entry.
        Return If(_selectedAccount?.LorvatorAccountId, Guid.Empty)
      End Get
      Set(value As Guid)
        Dim newNullable = GetNullableGuid(value)
        ' Writes are dropped while SuppressLorvatorAccountChanged is above zero, even when they
        ' would change the value. This is what shields the account during a list swap.
        If SuppressLorvatorAccountChanged = 0 AndAlso _selectedAccount IsNot Nothing AndAlso IsDifferent(newNullable, _selectedAccount.LorvatorAccountId) Then
          _selectedAccount.LorvatorAccountId = newNullable
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountGroup As Guid
      Get
        Return If(_selectedAccount?.GroupUID, Guid.Empty)
      End Get
      Set(value As Guid)
        Dim nullableValue = GetNullableGuid(value)
        If _selectedAccount IsNot Nothing AndAlso IsDifferent(_selectedAccount.GroupUID, nullableValue) Then
          _selectedAccount.GroupUID = nullableValue
          OnAccountChanged()
          ' This mirrors the category setter. The color and name come from the matching group in
          ' Groups, and Guid.Empty selects the no-group placeholder.
          Dim group As Group = _groups?.FirstOrDefault(Function(x) x.GroupUID = value)
          _selectedAccount.GroupColor = If(group?.Color, -1)
          _selectedAccount.GroupName = group?.Name
        End If
      End Set
    End Property

    Public Property AccountImportNumber As Integer
      Get
        Return If(_selectedAccount Is Nothing, 0, _selectedAccount.ImportId)
      End Get
      Set(value As Integer)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.ImportId <> value Then
          _selectedAccount.ImportId = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountInEvaluations As Auswertungsberücksichtigungen
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.EvaluationType)
      End Get
      Set(value As Auswertungsberücksichtigungen)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.EvaluationType <> value Then
          _selectedAccount.EvaluationType = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountIsActive As Boolean
      Get
        Return If(_selectedAccount Is Nothing, False, _selectedAccount.IsActive)
      End Get
      Set(value As Boolean)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.IsActive <> value Then
          _selectedAccount.IsActive = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountName As String
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.Name)
      End Get
      Set(value As String)
        ' The comparison uses the value returned by GetCuttedString with 255. An input that
        ' becomes equal to the stored name therefore counts as no change.
        value = GetCuttedString(value, 255)
        If _selectedAccount IsNot Nothing AndAlso Not String.Equals(_selectedAccount.Name, value) Then
          _selectedAccount.Name = value
          _selectedAccount.Name = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountNumber As Integer
      Get
        ' For an Integer property, Nothing is 0, so an empty selection reads the same as in the
        ' other numeric getters.
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.AccountNumber)
      End Get
      Set(value As Integer)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.AccountNumber <> value Then
          _selectedAccount.AccountNumber = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountShortName As String
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.Shortname)
      End Get
      Set(value As String)
        ' As with the name, the value returned by GetCuttedString, here with 10, is both compared
        ' and stored.
        value = GetCuttedString(value, 10)
        If _selectedAccount IsNot Nothing AndAlso Not String.Equals(_selectedAccount.Shortname, value) Then
          _selectedAccount.Shortname = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountTageslosung As KontoTageslosungen
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.DayEvaluation)
      End Get
      Set(value As KontoTageslosungen)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.DayEvaluation <> value Then
          _selectedAccount.DayEvaluation = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountTax As Single
      Get
        Return If(_selectedAccount Is Nothing, 0, _selectedAccount.Tax)
      End Get
      Set(value As Single)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.Tax <> value Then
          _selectedAccount.Tax = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountTaxAccount As Integer
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.TaxAccount)
      End Get
      Set(value As Integer)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.TaxAccount <> value Then
          _selectedAccount.TaxAccount = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public Property AccountVisibilityLevel As Sichtbarkeitslevel
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.VisibilityLevel)
      End Get
      Set(value As Sichtbarkeitslevel)
        If _selectedAccount IsNot Nothing AndAlso _selectedAccount.VisibilityLevel <> value Then
          _selectedAccount.VisibilityLevel = value
          OnAccountChanged()
        End If
      End Set
    End Property

    ''' <summary>
    ''' This is the one id property that stays nullable toward the view. No Guid.Empty mapping
    ''' happens here, so Nothing passes through unchanged.
    ''' </summary>
    Public Property AccountSymbolUID As System.Nullable(Of Guid)
      Get
        Return If(_selectedAccount Is Nothing, Nothing, _selectedAccount.SymbolUID)
      End Get
      Set(value As System.Nullable(Of Guid))
        If _selectedAccount IsNot Nothing AndAlso IsDifferent(_selectedAccount.SymbolUID, value) Then
          _selectedAccount.SymbolUID = value
          OnAccountChanged()
        End If
      End Set
    End Property

    Public ReadOnly Property IsAccountSelected As Boolean
      Get
        Return _selectedAccount IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' The image has no setter. SetSymbol assigns it on the account directly and raises this
    ''' property's notification itself.
    ''' </summary>
    Public ReadOnly Property AccountSymbol As Byte()
      Get
        Return _selectedAccount?.Symbol
      End Get
    End Property

    ''' <summary>
    ''' The symbol command supplies the choice, and a result of Nothing returns without any change.
    ''' The id is set through AccountSymbolUID, so a new id marks the account changed. The image
    ''' bytes are assigned directly afterwards and are refreshed even when the chosen id equals the
    ''' current one.
    ''' </summary>
    Public Sub SetSymbol()
      If _selectedAccount Is Nothing OrElse _selectSymbolCommand Is Nothing Then Exit Sub

      Dim symbol = _selectSymbolCommand.GetSymbol
      If symbol Is Nothing Then Exit Sub

      AccountSymbolUID = symbol.SymbolUID
      _selectedAccount.Symbol = symbol.SymbolSmall
      OnPropertyChanged(NameOf(AccountSymbol))
    End Sub

    ''' <summary>
    ''' CallerMemberName supplies the name of the calling property setter, so the notification names
    ''' the edited property. Every caller checks that an account is selected before calling, because
    ''' the selected account is passed to MarkAsChanged.
    ''' </summary>
    Private Sub OnAccountChanged(<CallerMemberName> Optional propertyName As String = Nothing)
      _repository.BookingAccounts.MarkAsChanged(_selectedAccount)
      OnPropertyChanged(propertyName)
      HasUnsavedChanges = True
    End Sub

    ''' <summary>
    ''' This field is public, so other code can also suspend the Lorvator account setter. Any
    ''' caller that raises it must lower it again, or every later edit of that field is silently
    ''' ignored.
    ''' </summary>
    Public SuppressLorvatorAccountChanged As Integer = 0

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' GetData runs inside the background task started by LoadDataAsync. It only reads and builds
    ''' lists, and the results are assigned to the bindable properties after the await. The four
    ''' enum lists come from the enum values, with names from EnumNames.GetGermanName.
    ''' </summary>
    Private Function GetData() As LoadResult
      Dim result As New LoadResult
      result.Accounts = GetAccounts()
      result.AccountTypes = NameValuePair(Of BuchungsTypen).CreateList(Function(x) EnumNames.GetGermanName(x))
      result.Categories = GetCategories()
      result.Companies = GetCompanies()
      result.DayReportGroups = GetDayReportGroups()
      result.LorvatorAccounts = GetLorvatorAccounts()
      result.Groups = GetGroups()
      result.InEvaluations = NameValuePair(Of Auswertungsberücksichtigungen).CreateList(Function(x) EnumNames.GetGermanName(x))
      result.Tageslosungen = NameValuePair(Of KontoTageslosungen).CreateList(Function(x) EnumNames.GetGermanName(x))
      result.VisibilityLevels = NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(x) EnumNames.GetGermanName(x))
      Return result
    End Function

    Private Function GetAccounts() As ObservableCollection(Of BookingAccount)
      ' The visibility level and company filter fixed in the constructor restrict which accounts
      ' are returned.
      Dim result = _repository.BookingAccounts.GetAccounts(_filterCompanies, _visibility)
      ' Accounts are sorted by number, with the name breaking ties. For example, two accounts
      ' numbered 5, named B and A, come out as A then B.
      Dim orderedList = result.OrderBy(Function(x) x.AccountNumber).ThenBy(Function(x) x.Name)
      Return New ObservableCollection(Of BookingAccount)(orderedList)
    End Function

    ''' <summary>
    ''' A placeholder with Guid.Empty and color -1 is always at index 0, ahead of the loaded
    ''' categories sorted by SortId and then Name. A list from a repository that returns no
    ''' categories still holds this one entry.
    ''' </summary>
    Private Function GetCategories() As List(Of Models.Common.Category)
      Dim result = New List(Of Models.Common.Category)
      Dim noCategory As New Models.Common.Category
      noCategory.Color = -1
      noCategory.Name = _localizationService?.NoCategoryLongName
      noCategory.CategoryUID = Guid.Empty
      result.Add(noCategory)
      result.AddRange(_repository.Categories.GetCategories(KategorieTypen.Taets, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name))
      Return result
    End Function

    ''' <summary>
    ''' The first entry uses Guid.Empty for both CompanyUID and OrganizationUID. The loaded
    ''' companies follow in SortId and then Name order, restricted by the same company filter as the
    ''' accounts.
    ''' </summary>
    Private Function GetCompanies() As List(Of Company)
      Dim result = New List(Of Company)
      Dim allCompany = New Company
      allCompany.Color = -1
      allCompany.CompanyUID = Guid.Empty
      allCompany.Name = _localizationService?.AllBusinesses
      allCompany.OrganizationUID = Guid.Empty
      result.Add(allCompany)
      result.AddRange(_repository.Companies.GetCompanies(_filterCompanies).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name))
      Return result
    End Function

    ''' <summary>
    ''' This uses the same placeholder-first layout as GetGroups, but queries groups of type
    ''' Tagesberichte instead of Buchungskonten.
    ''' </summary>
    Private Function GetDayReportGroups() As List(Of [Group])
      Dim result = New List(Of [Group])
      Dim noGroup = New [Group]
      noGroup.Color = -1
      noGroup.Name = _localizationService?.NoGroupLongName
      noGroup.GroupUID = Guid.Empty
      result.Add(noGroup)
      result.AddRange(_repository.Groups.GetGroups(GruppeTypen.Tagesberichte, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name))
      Return result
    End Function

    ''' <summary>
    ''' The first entry is a Guid.Empty placeholder for no Lorvator account. It has no color set,
    ''' unlike the other placeholders.
    ''' </summary>
    Private Function GetLorvatorAccounts() As List(Of LorvatorAccount)
      Dim result As New List(Of LorvatorAccount)
      Dim noLorvatorAccount As New LorvatorAccount
      noLorvatorAccount.AccountUID = Guid.Empty
      noLorvatorAccount.Name = _localizationService?.NoLorvatorAccount
      result.Add(noLorvatorAccount)

      result.AddRange(_repository.LorvatorAccounts.GetAccounts().OrderBy(Function(acc) acc.SortId).ThenBy(Function(acc) acc.Name))
      Return result
    End Function

    ''' <summary>
    ''' Groups are loaded with GruppeTypen.Buchungskonten, behind a no-group placeholder whose id is
    ''' Guid.Empty.
    ''' </summary>
    Private Function GetGroups() As List(Of [Group])
      Dim result = New List(Of [Group])
      Dim noGroup As New [Group]
      noGroup.Color = -1
      noGroup.Name = _localizationService?.NoGroupLongName
      noGroup.GroupUID = Guid.Empty
      result.Add(noGroup)
      result.AddRange(_repository.Groups.GetGroups(GruppeTypen.Buchungskonten, False).OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name))
      Return result
    End Function

#End Region

#Region "Commands"

    Public Sub CreateNew()
      ' The next number is one above the current maximum, and gaps are not reused. For numbers 3,
      ' 7 and 5 the new account gets 8. An empty or missing collection starts at 1.
      Dim nextNumber = If(_accounts IsNot Nothing AndAlso _accounts.Count <> 0, _accounts.Max(Function(x) x.AccountNumber) + 1, 1)
      Dim newAccount As New BookingAccount With {
          .AccountNumber = nextNumber,
          .AccountUID = Guid.NewGuid,
          .IsActive = True,
          .Name = "Neues Konto",
          .Shortname = "NK"}

      ' The account is registered with the repository before it appears in the collection. If no
      ' collection exists yet, the Accounts setter creates an empty one, which selects nothing,
      ' and the new account is then added and selected.
      _repository.BookingAccounts.Add(newAccount)
      If _accounts Is Nothing Then Accounts = New ObservableCollection(Of BookingAccount)
      _accounts.Add(newAccount)
      SelectedAccount = newAccount
      HasUnsavedChanges = True
    End Sub

    Private _editGroupsCommand As IEditGroupsCommand
    Private _editCategoriesCommand As IEditCategoriesCommand
    Private _editLorvatorAccountsCommand As IEditLorvatorAccountsCommand
    Private _selectSymbolCommand As ISelectSymbolCommand

#End Region

#Region "Lengthy operations"

    Public Async Function EditDayReportGroupsAsync() As Task
      ' The edit command returns whether anything was edited. Only a True result leads to the list
      ' being reloaded.
      If _editGroupsCommand Is Nothing OrElse Not _editGroupsCommand.EditGroups(GruppeTypen.Tagesberichte) Then Exit Function

      Try
        IsBusy = True
        ' No id is saved and restored around this line, because the DayReportGroups setter
        ' preserves the account's choice itself.
        DayReportGroups = Await Task.Factory.StartNew(Function() GetDayReportGroups)
      Catch ex As Exception
        _exceptionHandler?.HandleException("Fehler beim Laden der Tagesberichts-Gruppen", ex)
      Finally
        IsBusy = False
      End Try
    End Function

    Public Async Function ManageCategoriesAsync() As Task
      If _editCategoriesCommand Is Nothing OrElse Not _editCategoriesCommand.EditCategories(KategorieTypen.Taets) Then Exit Function
      Try
        IsBusy = True
        ' The Categories setter does not keep the selection, so the current id is saved here and
        ' written back after the new list is in place. If the account's category still has the
        ' same id, the write-back finds no difference and marks nothing.
        Dim tempUid = AccountCategory
        Categories = Await Task.Factory.StartNew(Function() GetCategories)
        AccountCategory = tempUid
      Catch ex As Exception
        _exceptionHandler?.HandleException("Fehler beim Laden der Kategorien", ex)
      Finally
        IsBusy = False
      End Try
    End Function

    Public Async Function ManageGroupsAsync() As Task
      If _editGroupsCommand Is Nothing OrElse Not _editGroupsCommand.EditGroups(GruppeTypen.Buchungskonten) Then Exit Function

      Try
        IsBusy = True
        ' The same save and restore is done for the account group, because the Groups setter does
        ' not preserve it either.
        Dim tempUid = AccountGroup
        Groups = Await Task.Factory.StartNew(Function() GetGroups)
        AccountGroup = tempUid
      Catch ex As Exception
        _exceptionHandler?.HandleException("Fehler beim Laden der Gruppen", ex)
      Finally
        IsBusy = False
      End Try
    End Function

    Public Async Function EditLorvatorAccountsAsync() As Task
      If Not _editLorvatorAccountsCommand?.EditLorvatorAccounts() Then Exit Function

      Try
        ' This method counts BusyOperations up and down instead of setting IsBusy. The
        ' LorvatorAccounts setter suppresses writes from the selector while it swaps the list.
        BusyOperations += 1
        LorvatorAccounts = Await Task.Run(Function() GetLorvatorAccounts)
      Catch ex As Exception
        _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingLorvatorAccounts, ex)
      Finally
        BusyOperations -= 1
      End Try
    End Function

    Public Async Function LoadDataAsync() As Task
      Try
        IsBusy = True
        ' All repository reads happen inside GetData on the started task. The assignments below
        ' run after the await on the caller's context.
        Dim loadResult = Await Task.Factory.StartNew(Function() GetData)
        Categories = loadResult.Categories
        Companies = loadResult.Companies
        DayReportGroups = loadResult.DayReportGroups
        LorvatorAccounts = loadResult.LorvatorAccounts
        Groups = loadResult.Groups
        AccountTypes = loadResult.AccountTypes
        Tageslosungen = loadResult.Tageslosungen
        VisibilityLevels = loadResult.VisibilityLevels
        InEvaluations = loadResult.InEvaluations
        ' Accounts is assigned last. Its setter selects the first account, and by then every
        ' lookup list the account's ids refer to is already in place for the bound selectors.
        Accounts = loadResult.Accounts
      Catch ex As Exception
        ' Any failure in loading leaves all the properties as they were before the call, because
        ' the assignments come after the awaited task.
        _exceptionHandler?.HandleException("Fehler beim Laden der Daten", ex)
      Finally
        IsBusy = False
      End Try
    End Function

    Private _hasUnsavedChanges As Boolean

    ''' <summary>
    ''' Setting this to False also clears the repository's tracked changes, and SaveDataAsync relies
    ''' on that after a save. Setting it to False anywhere else discards the change marks. Setting
    ''' it to True leaves the repository untouched.
    ''' </summary>
    Public Property HasUnsavedChanges As Boolean
      Get
        Return _hasUnsavedChanges
      End Get
      Set(value As Boolean)
        If _hasUnsavedChanges <> value Then
          _hasUnsavedChanges = value
          If Not value Then _repository.BookingAccounts.ClearChanges()
          OnPropertyChanged()
        End If
      End Set
    End Property

    Public Async Function SaveDataAsync() As Task
      Try
        IsBusy = True
        ' SaveChanges runs on a started task. The flag reset and the message after it run only if
        ' the save returns without an exception.
        Await Task.Factory.StartNew(Sub() _repository.SaveChanges())
        HasUnsavedChanges = False
        ' The message is sent only after a successful save. If saving throws, HasUnsavedChanges
        ' stays True and no message is sent.
        _messagesClient?.SendBookingAccountsChanged
      Catch ex As Exception
        _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex)
      Finally
        IsBusy = False
      End Try
    End Function

#End Region

    ''' <summary>
    ''' LoadResult carries the results of GetData from the background task back to LoadDataAsync in
    ''' a single object. LoadDataAsync then copies each field into its bindable property.
    ''' </summary>
    Private Class LoadResult
      Public Accounts As ObservableCollection(Of BookingAccount)
      Public AccountTypes As List(Of NameValuePair(Of BuchungsTypen))
      Public Categories As List(Of Models.Common.Category)
      Public Companies As List(Of Company)
      Public DayReportGroups As List(Of [Group])
      Public LorvatorAccounts As List(Of LorvatorAccount)
      Public Groups As List(Of [Group])
      Public InEvaluations As List(Of NameValuePair(Of Auswertungsberücksichtigungen))
      Public Tageslosungen As List(Of NameValuePair(Of KontoTageslosungen))
      Public VisibilityLevels As List(Of NameValuePair(Of Sichtbarkeitslevel))
    End Class

#Region "IDisposable Support"

    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' The messages client is disposed only on an explicit Dispose call, and only once. Setting
      ' it to Nothing makes the ?. call in SaveDataAsync skip sending afterwards.
      If Not Me.disposedValue Then
        If disposing Then
          If _messagesClient IsNot Nothing Then
            _messagesClient.Dispose()
            _messagesClient = Nothing
          End If
        End If
      End If
      ' The flag is set even when disposing is False. After that, a later call with True no longer
      ' disposes the client.
      Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
      Dispose(True)
    End Sub

#End Region

  End Class
End Namespace
