' Loads money accounts, booking accounts, template sets and templates from the cashbook unit of
' work on a background task, then exposes them as a chain of selections. The selected money
' account decides which sets are shown, and the selected set decides which templates are shown.
' Editing a set through the Set* properties, or any property of a shown template, marks that
' entity as changed in the repository and sets HasUnsavedChanged. The create and delete methods
' update the repository, the full lists and the visible collections together so they stay in step.
' LoadTemplatesAsync fills _allSets and _allTemplates, which the create methods add to, and
' SaveChangesAsync commits and then clears change tracking.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums
Imports Models.Cashbook
Imports Models.Common
Imports Models.Repositories
Imports ViewModels.Services

Namespace Cashbook
Public Class TemplatesViewModel
	Inherits ViewModelBase

	Private _repository As ICashbookUnitOfWork
	Private _exceptionHandler As IExceptionHandler
	Private _userVisibility As Sichtbarkeitslevel
	''' <summary>
	''' Booking accounts from the last load; used to look up account numbers when a template is
	''' edited, and its first entry is the default account for new templates.
	''' </summary>
	Private _accounts As List(Of BookingAccount)
	Private _moneyAccounts As IEnumerable(Of MoneyAccount) = New List(Of MoneyAccount)

	Private _selectedMoneyAccount As Guid
	Private _visibilityLevels As List(Of NameValuePair(Of Sichtbarkeitslevel)) = New List(Of NameValuePair(Of Sichtbarkeitslevel))
	''' <summary>
	''' Every loaded set across all money accounts; _sets holds only those of the selected money
	''' account, and both are changed together by the create and delete methods.
	''' </summary>
	Private _allSets As List(Of BookingTemplateSet)
	Private _sets As ObservableCollection(Of BookingTemplateSet)
	Private _selectedSet As BookingTemplateSet
	''' <summary>
	''' Every loaded template across all loaded sets; _setTemplates holds only those of the selected
	''' set.
	''' </summary>
	Private _allTemplates As List(Of BookingTemplate)
	Private _setTemplates As ObservableCollection(Of BookingTemplate)
	Private _selectedTemplate As BookingTemplate
	''' <summary>
	''' UIDs of sets created since the last successful save; DeleteSelectedTemplateSet deletes these
	''' from the repository outright instead of flagging them IsDeleted.
	''' </summary>
	Private _newSets As HashSet(Of Guid) = New HashSet(Of Guid)
	''' <summary>
	''' The three filters are read only by the load queries, so changing them takes effect on the
	''' next LoadTemplatesAsync.
	''' </summary>
	Private _filterCompanies As IEnumerable(Of Guid)
	Private _filterBusinesses As IEnumerable(Of Guid)
	Private _filterDepartments As IEnumerable(Of Guid)
	Private _hasUnsavedChanges As Boolean = False

	''' <summary>
	''' Only repository is checked for Nothing; exceptionHandler and enumNames are used with the
	''' null-conditional operator, so they may be Nothing.
	''' </summary>
	Public Sub New(repository As ICashbookUnitOfWork, exceptionHandler As IExceptionHandler, enumNames As IEnumNamesService, userVisibility As Sichtbarkeitslevel, filterCompanies As IEnumerable(Of Guid), filterBusinesses As IEnumerable(Of Guid), filterDepartments As IEnumerable(Of Guid))
		If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
		_repository = repository
		_exceptionHandler = exceptionHandler
		_userVisibility = userVisibility
		_filterCompanies = filterCompanies
		_filterBusinesses = filterBusinesses
		_filterDepartments = filterDepartments

		' Each visibility level gets its display name from enumNames and its integer value as the
		' pair's value; with no enumNames service the names are Nothing.
		_visibilityLevels = NameValuePair(Of Sichtbarkeitslevel).CreateList(Function(x) enumNames?.GetName(x), Function(x) CInt(x.Value))
	End Sub

	Public Property MoneyAccounts As IEnumerable(Of MoneyAccount)
		Get
			Return _moneyAccounts
		End Get
		Set(value As IEnumerable(Of MoneyAccount))
			If Not Equals(_moneyAccounts, value) Then
				_moneyAccounts = value
				OnPropertyChanged(NameOf(MoneyAccounts))
				' Empty or Nothing account lists give Guid.Empty. If this equals the current
				' selection, the SelectedMoneyAccount setter would do nothing, so SetSets is
				' called directly to refresh the sets from newly loaded data, for example when a
				' reload keeps the same first account.
				Dim firstAccount = If(value?.FirstOrDefault()?.AccountUID, Guid.Empty)
				If _selectedMoneyAccount = firstAccount Then
					SetSets()
				Else
					SelectedMoneyAccount = firstAccount
				End If
			End If
		End Set
	End Property

	Public Property SelectedMoneyAccount As Guid
		Get
			Return _selectedMoneyAccount
		End Get
		Set(value As Guid)
			' A change starts the cascade: SetSets replaces Sets, which selects its first set,
			' which rebuilds SetTemplates, which selects its first template.
			If _selectedMoneyAccount <> value Then
				_selectedMoneyAccount = value
				OnPropertyChanged(NameOf(SelectedMoneyAccount))
				OnPropertyChanged(NameOf(CanCreateTemplateSet))
				SetSets()
			End If
		End Set
	End Property

	Public ReadOnly Property VisibilityLevels As IList(Of NameValuePair(Of Sichtbarkeitslevel))
		Get
			Return _visibilityLevels
		End Get
	End Property

	Public Property Sets As ObservableCollection(Of BookingTemplateSet)
		Get
			Return _sets
		End Get
		Set(value As ObservableCollection(Of BookingTemplateSet))
			If Not Equals(_sets, value) Then
				_sets = value
				OnPropertyChanged(NameOf(Sets))
				' Picks the first set, or Nothing when the collection is empty or Nothing.
				SelectedSet = value?.FirstOrDefault
			End If
		End Set
	End Property

	Public Property SelectedSet As BookingTemplateSet
		Get
			Return _selectedSet
		End Get
		Set(value As BookingTemplateSet)
			' All the Set* properties read through _selectedSet, so each of them and the dependent
			' Can* flags are announced when the selection changes.
			If Not Equals(_selectedSet, value) Then
				_selectedSet = value
				OnPropertyChanged(NameOf(SelectedSet))
				OnPropertyChanged(NameOf(IsSetSelected))
				OnPropertyChanged(NameOf(SetColor))
				OnPropertyChanged(NameOf(SetName))
				OnPropertyChanged(NameOf(SetNote))
				OnPropertyChanged(NameOf(SetShortname))
				OnPropertyChanged(NameOf(SetSortId))
				OnPropertyChanged(NameOf(SetVisibility))
				OnPropertyChanged(NameOf(CanCreateTemplate))
				OnPropertyChanged(NameOf(CanDeleteTemplateSet))
				SetSetTemplates()
			End If
		End Set
	End Property


	Public ReadOnly Property IsSetSelected As Boolean
		Get
			Return _selectedSet IsNot Nothing
		End Get
	End Property

	Public Property SetColor As Integer
		Get
			' -1 means no set is selected, the same value CreateTemplateSet gives a new set's
			' Color.
			Return If(_selectedSet?.Color, -1)
		End Get
		Set(value As Integer)
			If _selectedSet IsNot Nothing AndAlso _selectedSet.Color <> value Then
				_selectedSet.Color = value
				OnSetChanged()
			End If
		End Set
	End Property

	Public Property SetName As String
		Get
			Return _selectedSet?.Name
		End Get
		Set(value As String)
			' The value is passed through GetCuttedString with a limit of 255 before the
			' comparison, so equality is judged on the resulting string.
			value = GetCuttedString(value, 255)
			If _selectedSet IsNot Nothing AndAlso Not String.Equals(_selectedSet.Name, value) Then
				_selectedSet.Name = value
				OnSetChanged()
			End If
		End Set
	End Property

	Public Property SetNote As String
		Get
			Return _selectedSet?.Note
		End Get
		Set(value As String)
			If _selectedSet IsNot Nothing AndAlso Not String.Equals(_selectedSet.Note, value) Then
				_selectedSet.Note = value
				OnSetChanged()
			End If
		End Set
	End Property

	Public Property SetShortname As String
		Get
			Return _selectedSet?.Shortname
		End Get
		Set(value As String)
			' Same as SetName, but with a limit of 10.
			value = GetCuttedString(value, 10)
			If _selectedSet IsNot Nothing AndAlso Not String.Equals(_selectedSet.Shortname, value) Then
				_selectedSet.Shortname = value
				OnSetChanged()
			End If
		End Set
	End Property

	Public Property SetSortId As Integer
		Get
			Return If(_selectedSet?.SortId, 0)
		End Get
		Set(value As Integer)
			If _selectedSet IsNot Nothing AndAlso _selectedSet.SortId <> value Then
				_selectedSet.SortId = value
				OnSetChanged()
			End If
		End Set
	End Property

	Public Property SetVisibility As Sichtbarkeitslevel
		Get
			' With no set selected this returns the Sichtbarkeitslevel whose value is 0.
			Return If(_selectedSet?.Visibility, 0)
		End Get
		Set(value As Sichtbarkeitslevel)
			If _selectedSet IsNot Nothing AndAlso _selectedSet.Visibility <> value Then
				_selectedSet.Visibility = value
				OnSetChanged()
			End If
		End Set
	End Property

	''' <summary>
	''' CallerMemberName fills in the calling property's name, so each Set* setter raises its own
	''' change notification after the set is marked as changed.
	''' </summary>
	Private Sub OnSetChanged(<CallerMemberName> Optional propertyName As String = Nothing)
		_repository.TemplateSets.MarkAsChanged(_selectedSet)
		OnPropertyChanged(propertyName)
		HasUnsavedChanged = True
	End Sub

	Private Sub SetSets()
		' An empty collection rather than Nothing keeps bindings working and lets
		' CreateTemplateSet add to _sets.
		If _selectedMoneyAccount = Guid.Empty OrElse _allSets Is Nothing Then
			Sets = New ObservableCollection(Of BookingTemplateSet)
			Return
		End If

		' A new collection is built on every call, so the Sets setter always sees a different
		' reference and reselects the first set.
		Sets = New ObservableCollection(Of BookingTemplateSet)(_allSets.Where(Function(x) x.MoneyAccountUID = _selectedMoneyAccount))
	End Sub

	Public Property SetTemplates As ObservableCollection(Of BookingTemplate)
		Get
			Return _setTemplates
		End Get
		Set(value As ObservableCollection(Of BookingTemplate))
			If Not Equals(_setTemplates, value) Then
				' Handlers are detached from the old templates before the swap, so only templates
				' in the current collection report edits to Template_PropertyChanged.
				If _setTemplates IsNot Nothing Then
					For Each item In _setTemplates
						RemoveHandler item.PropertyChanged, AddressOf Template_PropertyChanged
					Next
				End If

				_setTemplates = value
				OnPropertyChanged(NameOf(SetTemplates))

				If value IsNot Nothing Then
					For Each item In value
						AddHandler item.PropertyChanged, AddressOf Template_PropertyChanged
					Next
				End If

				SelectedTemplate = value?.FirstOrDefault
			End If
		End Set
	End Property

	Public Property SelectedTemplate As BookingTemplate
		Get
			Return _selectedTemplate
		End Get
		Set(value As BookingTemplate)
			If Not Equals(_selectedTemplate, value) Then
				_selectedTemplate = value
				OnPropertyChanged(NameOf(SelectedTemplate))
				OnPropertyChanged(NameOf(CanDeleteTemplate))
			End If
		End Set
	End Property

	Private Sub SetSetTemplates()
		If _selectedSet Is Nothing OrElse _allTemplates Is Nothing Then
			SetTemplates = New ObservableCollection(Of BookingTemplate)
			Return
		End If

		' Filtering keeps the order of _allTemplates, which is sorted by SortId at load.
		Dim templatesOfSet = _allTemplates.Where(Function(x) x.SetUID = _selectedSet.SetUID)
		SetTemplates = New ObservableCollection(Of BookingTemplate)(templatesOfSet)
	End Sub

	''' <summary>
	''' Any property change of a watched template marks it changed and sets HasUnsavedChanged. When
	''' AccountNumber changes, the matching booking account's name, UID and name-as-booking-text are
	''' copied in. Those assignments raise the handler again with other property names, which only
	''' mark the template again. An unknown account number leaves the other fields unchanged.
	''' </summary>
	Private Sub Template_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
		Dim template = CType(sender, BookingTemplate)
		_repository.Templates.MarkAsChanged(template)
		HasUnsavedChanged = True

		Select Case e.PropertyName
			Case NameOf(template.AccountNumber)
				Dim account = _accounts?.FirstOrDefault(Function(x) x.AccountNumber = template.AccountNumber)
				If account IsNot Nothing Then
					template.AccountName = account.Name
					template.AccountUID = account.AccountUID
					template.BookingText = account.Name
				End If
		End Select
	End Sub

	Public ReadOnly Property CanCreateTemplate As Boolean
		Get
			' At least one account is required because CreateTemplate takes _accounts.First as the
			' default.
			Return _selectedSet IsNot Nothing AndAlso _accounts IsNot Nothing AndAlso _accounts.Count > 0
		End Get
	End Property

	Public ReadOnly Property CanCreateTemplateSet As Boolean
		Get
			Return _selectedMoneyAccount <> Guid.Empty
		End Get
	End Property

	Public ReadOnly Property CanDeleteTemplate As Boolean
		Get
			Return _selectedTemplate IsNot Nothing
		End Get
	End Property

	Public ReadOnly Property CanDeleteTemplateSet As Boolean
		Get
			Return _selectedSet IsNot Nothing
		End Get
	End Property

	Public Sub CreateTemplate()
		If Not CanCreateTemplate Then Return
		Dim order As Integer
		' New templates go after the highest SortId in the set, for example 1 and 3 give 4; an
		' empty set starts at 1.
		If _setTemplates IsNot Nothing AndAlso _setTemplates.Count <> 0 Then
			order = _setTemplates.Max(Function(x) x.SortId) + 1
		Else
			order = 1
		End If

		Dim account = _accounts.First
		' Expenses or Income gets the account's DefaultAmount depending on its DefaultType; the
		' other side is 0.
		Dim newTemplate = New BookingTemplate With {
			.AccountName = account.Name,
			.AccountNumber = account.AccountNumber,
			.AccountUID = account.AccountUID,
			.BookingText = account.Name,
			.BookingType = account.DefaultType,
			.Expenses = If(account.DefaultType = BuchungsTypen.Ausgabe, account.DefaultAmount, 0),
			.LorvatorAccountId = account.LorvatorAccountId,
			.Income = If(account.DefaultType = BuchungsTypen.Einnahme, account.DefaultAmount, 0),
			.SetUID = _selectedSet.SetUID,
			.SortId = order,
			.TemplateUID = Guid.NewGuid(),
			.Visibility = Sichtbarkeitslevel.Anfänger
			}
		' The template is added to the repository, the full list and the visible list. The handler
		' is attached here by hand because the SetTemplates setter, which normally attaches it, is
		' not run.
		_repository.Templates.Add(newTemplate)
		_allTemplates.Add(newTemplate)
		_setTemplates.Add(newTemplate)
		AddHandler newTemplate.PropertyChanged, AddressOf Template_PropertyChanged
		HasUnsavedChanged = True
		SelectedTemplate = newTemplate
	End Sub

	Public Sub CreateTemplateSet()
		If Not CanCreateTemplateSet Then Return
		Dim order As Integer
		' Same numbering as for templates: the highest set SortId plus 1, or 1 when there are no
		' sets.
		If _sets IsNot Nothing AndAlso _sets.Count <> 0 Then
			order = _sets.Max(Function(x) x.SortId) + 1
		Else
			order = 1
		End If

		Dim newSet = New BookingTemplateSet With {
			.Color = -1,
			.MoneyAccountUID = _selectedMoneyAccount,
			.Name = "Neues Vorlagenset",
			.SetUID = Guid.NewGuid(),
			.SortId = order
			}
		_repository.TemplateSets.Add(newSet)
		' Recorded as new so that deleting it before a save removes it from the repository instead
		' of flagging it.
		_newSets.Add(newSet.SetUID)
		_allSets.Add(newSet)
		_sets.Add(newSet)
		HasUnsavedChanged = True
		' Selecting the new set rebuilds SetTemplates, which is empty for a new set.
		SelectedSet = newSet
	End Sub

	Public Sub DeleteSelectedTemplate()
		If Not CanDeleteTemplate Then Return

		_repository.Templates.Delete(_selectedTemplate)
		_allTemplates.Remove(_selectedTemplate)
		_setTemplates.Remove(_selectedTemplate)
		HasUnsavedChanged = True
		' Moves the selection to the first remaining template, or Nothing when the set is now
		' empty.
		SelectedTemplate = _setTemplates.FirstOrDefault
	End Sub

	Public Sub DeleteSelectedTemplateSet()
		If Not CanDeleteTemplateSet Then Return
		' Sets created since the last save are deleted from the repository together with their
		' shown templates. Saved sets are only flagged IsDeleted and marked changed, and their
		' templates are not touched in the repository. In both cases the set and its templates
		' leave the local lists.
		If _newSets.Contains(_selectedSet.SetUID) Then
			_repository.TemplateSets.Delete(_selectedSet)
			For Each template In _setTemplates
				_repository.Templates.Delete(template)
			Next
		Else
			_selectedSet.IsDeleted = True
			_repository.TemplateSets.MarkAsChanged(_selectedSet)
		End If

		' These removals run while _selectedSet still holds the deleted set, because the RemoveAll
		' lambda and the Remove calls read it. The selection moves only at the end.
		_allTemplates.RemoveAll(Function(x) x.SetUID = _selectedSet.SetUID)
		_allSets.Remove(_selectedSet)
		_sets.Remove(_selectedSet)

		HasUnsavedChanged = True
		SelectedSet = _sets.FirstOrDefault
	End Sub

	Private Class Metadata
		Public Accounts As List(Of BookingAccount)
		Public MoneyAccounts As List(Of MoneyAccount)
		Public TemplateSets As List(Of BookingTemplateSet)
		Public Templates As List(Of BookingTemplate)
	End Class

	''' <summary>
	''' The repository queries run on a task-pool thread; errors are passed to the exception
	''' handler, and IsBusy is reset in Finally in every case.
	''' </summary>
	Public Async Function LoadTemplatesAsync() As Task
		Try
			IsBusy = True
			Dim data = Await Task.Factory.StartNew(Function() GetMetadata())

			_accounts = data.Accounts
			_allSets = data.TemplateSets
			_allTemplates = data.Templates
			' Assigned last, because this setter starts the selection cascade, which reads
			' _allSets and _allTemplates.
			MoneyAccounts = data.MoneyAccounts
		Catch ex As Exception
			_exceptionHandler?.HandleException("Fehler beim Laden der Daten", ex, "LoadTemplatesAsync")
		Finally
			IsBusy = False
		End Try
	End Function

	Public Async Function SaveChangesAsync() As Task
		Try
			IsBusy = True 'Muss ganz oben stehen, da es erst beim nächsten Dispatcher update aufgerufen wird!
			' _newSets is cleared and HasUnsavedChanged is reset only after SaveChanges returns.
			' If it throws, both stay as they were.
			Await Task.Factory.StartNew(Sub() _repository.SaveChanges())
			_newSets.Clear()
			HasUnsavedChanged = False
		Catch ex As Exception
			_exceptionHandler?.HandleException("Fehler beim Speichern der Vorlagen", ex, "SaveChangesAsync")
		Finally
			IsBusy = False
		End Try
	End Function

	''' <summary>
	''' Money accounts lead to their UIDs, those to the template sets, and the set UIDs to the
	''' templates, so only templates of visible sets are loaded.
	''' </summary>
	Private Function GetMetadata() As Metadata
		Dim moneyAccounts = GetMoneyAccounts()
		Dim moneyAccountIDs = moneyAccounts.Select(Function(x) x.AccountUID)
		Dim templateSets = GetBookingTemplateSets(moneyAccountIDs)
		Dim setIDs = templateSets.Select(Function(x) x.SetUID)
		Return New Metadata With {
			.Accounts = GetAccounts(),
			.MoneyAccounts = GetMoneyAccounts(),
			.Templates = GetBookingTemplates(setIDs),
			.TemplateSets = templateSets
		}
	End Function

	Public Property FilterCompanies As IEnumerable(Of Guid)
		Get
			Return _filterCompanies
		End Get
		Set(value As IEnumerable(Of Guid))
			' Setting a filter only raises a notification; nothing is reloaded here.
			If Not Equals(_filterCompanies, value) Then
				_filterCompanies = value
				OnPropertyChanged(NameOf(FilterCompanies))
			End If
		End Set
	End Property

	Private Function GetAccounts() As List(Of BookingAccount)
		Dim result = _repository.BookingAccounts.GetAccounts(_filterCompanies, _userVisibility)
		' Select(Function(x) x).ToList() puts the query result into a new list.
		Return result.Select(Function(x) x).ToList()
	End Function

	Public Property FilterBusinesses() As IEnumerable(Of Guid)
		Get
			Return _filterBusinesses
		End Get
		Set(value As IEnumerable(Of Guid))
			If Not Equals(_filterBusinesses, value) Then
				_filterBusinesses = value
				OnPropertyChanged(NameOf(FilterBusinesses))
			End If
		End Set
	End Property

	Public Property FilterDepartments() As IEnumerable(Of Guid)
		Get
			Return _filterDepartments
		End Get
		Set(value As IEnumerable(Of Guid))
			If Not Equals(_filterDepartments, value) Then
				_filterDepartments = value
				OnPropertyChanged(NameOf(FilterDepartments))
			End If
		End Set
	End Property

	Private Function GetMoneyAccounts() As List(Of MoneyAccount)
		Dim query = New DefaultMoneyAccountsQuery(_filterBusinesses, _filterDepartments, _userVisibility)
		Dim result = _repository.MoneyAccounts.GetAccounts(query)
		' Sorting by AccountNumber, then Name, decides which account comes first and so is
		' selected by default after a load.
		Return result.OrderBy(Function(x) x.AccountNumber).ThenBy(Function(x) x.Name).ToList()
	End Function

	Private Function GetBookingTemplateSets(moneyAccounts As IEnumerable(Of Guid)) As List(Of BookingTemplateSet)
		Dim query = New DefaultTemplateSetsQuery(moneyAccounts)
		Dim result = _repository.TemplateSets.GetSets(query)
		' The sort order here is the order in which sets are listed, and decides which set is
		' selected first.
		Return result.OrderBy(Function(x) x.SortId).ThenBy(Function(x) x.Name).ToList()
	End Function

	Private Function GetBookingTemplates(sets As IEnumerable(Of Guid)) As List(Of BookingTemplate)
		Dim query = New DefaultTemplatesQuery(sets, _userVisibility)
		Dim result = _repository.Templates.GetTemplates(query)
		' Sorted by SortId so the per-set collections built from _allTemplates show templates in
		' order.
		Return result.OrderBy(Function(x) x.SortId).ToList()
	End Function

	Public Property HasUnsavedChanged As Boolean
		Get
			Return _hasUnsavedChanges
		End Get
		Set
			' Only a change of value has an effect; going from True to False also clears change
			' tracking on the Templates and TemplateSets repositories.
			If _hasUnsavedChanges <> Value Then
				_hasUnsavedChanges = Value
				If Not Value Then
					_repository.Templates.ClearChanges()
					_repository.TemplateSets.ClearChanges()
				End If
				OnPropertyChanged(NameOf(HasUnsavedChanged))
			End If
		End Set
	End Property
End Class
End Namespace
