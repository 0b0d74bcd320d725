' Holds the state behind a support-case screen: date and category filters, the choices that must
' be made before a new entry can be added, the loaded entries and the one currently selected. Most
' selected-entry properties read from and write straight into _selectedSupportEntry. While nothing
' is selected they return a neutral value such as an empty string, Guid.Empty, Date.MinValue or
' STR_NOMAIL, and their setters drop the write. Assigning SelectedSupportEntry raises change
' notifications for the dependent properties. The editable ones report their edits through
' OnSupportEntryChanged, and some also re-notify the flags that depend on them. The constructor
' stores the injected services and commands, the user's employment id and the business and
' department ids, then builds the read-only task marker list.
Imports InvoiceBase.ViewModels
Imports ViewModels.Comparer
Imports ViewModels.Emails
Imports ViewModels.Emails.Commands
Imports ViewModels.IO.Commands
Imports ViewModels.Tasks
Imports ViewModels.Services
Imports HumanResourcesEnums
Imports ViewModels.Converter
Imports NodaTime
Imports ViewModels.Notes
Imports System.Collections.ObjectModel
Imports ViewModels.TaskManagement
Imports ViewModels.CustomerManagement
Imports ViewModels.Support.Commands
Imports System.Drawing
Imports ViewModels.Support
Imports ExtensionMethods
Imports Lorvator.DataModels
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.Notes
Imports Models.Support
Imports Models.TaskManagement
Namespace Support
Partial Public Class SupportManagerViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' These services and commands are supplied through the constructor and kept for the lifetime
    ''' of the view model. The constructor checks only the context factory for Nothing, so any of
    ''' these may be Nothing if the caller passes it.
    ''' </summary>
    Private _exceptionHandler As IExceptionHandler
    Private _enumNamesService As IEnumNamesService
    Private _supportEntryUnitOfWork As ISupportUnitOfWork
    ''' <summary>
    ''' Used by IsSelectedSupportEntryCustomerContactEmailValid, but only after the blank and
    ''' placeholder checks pass, so it is never called while no entry is selected.
    ''' </summary>
    Private _validateEmailCommand As IValidateEmailCommand
    Private _generateTaskTicketCommand As IGenerateTaskTicketCommand

    Private Const STR_NEWSUPPORTENTRYTITEL As String = "Neuer Supportfall"
    Private Const STR_NEWTASK As String = "Neue Aufgabe"
    Private Const STR_NEWMEMO As String = "Neue Memo"
    Private Const STR_NOBUSSINES As String = "Kein Betrieb"
    Private Const STR_NODEPARTMENT As String = "Keine Abteilung"
    Private Const STR_NOREGION As String = "Keine Region"
    Private Const STR_NOCUSTOMER As String = "Kein Kunde"
    Private Const STR_NOCUSTOMERPARTNER As String = "Kein Ansprechpartner"
    Private Const STR_NOEMPLOYMENT As String = "Kein Mitarbeiter"
    Private Const STR_NOPROJECT As String = "Kein Projekt"
    Private Const STR_NOSTATE As String = "Kein Status"
    ''' <summary>
    ''' Doubles as a sentinel. SelectedSupportEntryCustomerContactEmail returns it when there is no
    ''' address, and the validity check compares against it to treat that case as invalid without
    ''' calling the validator.
    ''' </summary>
    Private Const STR_NOMAIL As String = "Keine Email (Doppelklick zum eintragen)"

    ''' <summary>
    ''' Produces a data context on demand. It is the only constructor argument rejected when
    ''' Nothing.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' HasChanges has no setter, so this flag can only be changed from inside the class.
    ''' </summary>
    Private _hasChanges As Boolean
    Public ReadOnly Property HasChanges As Boolean
        Get
            Return _hasChanges
        End Get
    End Property

    ''' <summary>
    ''' Backs the read-only IsInitializing and, like _hasChanges, can only be changed inside the
    ''' class.
    ''' </summary>
    Private _isInitializing As Boolean
    Public ReadOnly Property IsInitializing As Boolean
        Get
            Return _isInitializing
        End Get
    End Property

    ''' <summary>
    ''' Built once in the constructor, one name/value pair per TaskMarkierungen value. It is wrapped
    ''' in a ReadOnlyCollection so bound controls cannot add or remove markers.
    ''' </summary>
    Private _taskMarkers As ReadOnlyCollection(Of NameValuePair(Of TaskMarkierungen))
    Public ReadOnly Property TaskMarkers As ReadOnlyCollection(Of NameValuePair(Of TaskMarkierungen))
        Get
            Return _taskMarkers
        End Get
    End Property

    ''' <summary>
    ''' Guid.Empty means no user employment is known. That keeps IsUserEmploymentUIDSet, and so
    ''' IsAddSupportEntryEnabled, False.
    ''' </summary>
    Private _userEmploymentUID As Guid
    Public ReadOnly Property IsUserEmploymentUIDSet As Boolean
        Get
            Return _userEmploymentUID <> Guid.Empty
        End Get
    End Property

#Region "Header"
    Private _creatorImage As Byte()

    Private _creatorName As String
    Private _creatorShortName As String
    ''' <summary>
    ''' Interpolating a Nothing name yields an empty segment, so an unset creator gives "Support
    ''' ()".
    ''' </summary>
    Public ReadOnly Property HeaderText As String
        Get
            Return $"Support ({_creatorName})"
        End Get
    End Property
#End Region

#Region "Filter"

    ''' <summary>
    ''' The default filter window covers the last seven days. With today as day D, the start is D-7
    ''' and the end is D, both at midnight because Date.Today carries no time part.
    ''' </summary>
    Private _startDate As Date = Date.Today.AddDays(-7)
    Public Property StartDate As Date
        Get
            Return _startDate
        End Get
        Set
            ' The notification is raised only on an actual change. Re-assigning the same date from
            ' a two-way binding therefore does not echo back to the view.
            If Not Object.Equals(_startDate, value) Then

                _startDate = value
                OnPropertyChanged("StartDate")
            End If
        End Set
    End Property

    Private _endDate As Date = Date.Today
    Public Property EndDate As Date
        Get
            Return _endDate
        End Get
        Set
            If Not Object.Equals(_endDate, value) Then

                _endDate = value
                OnPropertyChanged("EndDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each filter collection starts empty so bindings never see Nothing. Object.Equals compares
    ''' these collections by reference, so re-assigning the same instance raises nothing, and edits
    ''' to items inside are reported only by the ObservableCollection's own events.
    ''' </summary>
    Private _filterBusinesses As New ObservableCollection(Of FilterData(Of Guid))
    Public Property FilterBusinesses As ObservableCollection(Of FilterData(Of Guid))
        Get
            Return _filterBusinesses
        End Get
        Set
            If Not Object.Equals(_filterBusinesses, value) Then

                _filterBusinesses = value
                OnPropertyChanged("FilterBusinesses")
            End If
        End Set
    End Property

    Private _filterDepartments As New ObservableCollection(Of FilterData(Of Guid))
    Public Property FilterDepartments As ObservableCollection(Of FilterData(Of Guid))
        Get
            Return _filterDepartments
        End Get
        Set
            If Not Object.Equals(_filterDepartments, value) Then

                _filterDepartments = value
                OnPropertyChanged("FilterDepartments")
            End If
        End Set
    End Property

    Private _filterProjects As New ObservableCollection(Of FilterData(Of Guid))
    Public Property FilterProjects As ObservableCollection(Of FilterData(Of Guid))
        Get
            Return _filterProjects
        End Get
        Set
            If Not Object.Equals(_filterProjects, value) Then

                _filterProjects = value
                OnPropertyChanged("FilterProjects")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field name differs from the public name. The notification string must match the
    ''' property, FilterTaskKinds, or bound controls will not refresh.
    ''' </summary>
    Private _filterTaskTyps As New ObservableCollection(Of FilterData(Of TaskArten))
    Public Property FilterTaskKinds As ObservableCollection(Of FilterData(Of TaskArten))
        Get
            Return _filterTaskTyps
        End Get
        Set
            If Not Object.Equals(_filterTaskTyps, value) Then

                _filterTaskTyps = value
                OnPropertyChanged("FilterTaskKinds")
            End If
        End Set
    End Property

    Private _filterCreators As New ObservableCollection(Of FilterData(Of Guid))
    Public Property FilterCreators As ObservableCollection(Of FilterData(Of Guid))
        Get
            Return _filterCreators
        End Get
        Set
            If Not Object.Equals(_filterCreators, value) Then

                _filterCreators = value
                OnPropertyChanged("FilterCreators")
            End If
        End Set
    End Property

    Private _filterEditors As New ObservableCollection(Of FilterData(Of Guid))
    Public Property FilterEditors As ObservableCollection(Of FilterData(Of Guid))
        Get
            Return _filterEditors
        End Get
        Set
            If Not Object.Equals(_filterEditors, value) Then

                _filterEditors = value
                OnPropertyChanged("FilterEditors")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Starts as True, so the view model begins with automatic updating switched on.
    ''' </summary>
    Private _autoUpdate As Boolean = True
    Public Property AutoUpdate As Boolean
        Get
            Return _autoUpdate
        End Get
        Set
            If Not Object.Equals(_autoUpdate, value) Then

                _autoUpdate = value
                OnPropertyChanged("AutoUpdate")
            End If
        End Set
    End Property
#End Region

#Region "New SupportEntry"

    ''' <summary>
    ''' A new entry can be added only when business, department and project for it are chosen and
    ''' the user's employment id is known. Any of these four at Guid.Empty makes this False.
    ''' </summary>
    Public ReadOnly Property IsAddSupportEntryEnabled As Boolean
        Get
            Return IsNewEntryBusinessSet AndAlso IsNewEntryDepartmentSet AndAlso IsNewEntryProjectSet AndAlso IsUserEmploymentUIDSet
        End Get
    End Property

    ''' <summary>
    ''' Comparing a Guid with Nothing compares it with its default, Guid.Empty. The property is
    ''' therefore True exactly when a non-empty business id is stored.
    ''' </summary>
    Private _newEntryBusinessUID As Guid
    Public ReadOnly Property IsNewEntryBusinessSet As Boolean
        Get
            Return Not _newEntryBusinessUID = Nothing AndAlso Not _newEntryBusinessUID = Guid.Empty
        End Get
    End Property

    ''' <summary>
    ''' Follows the same rule as the business id: True only for a non-empty department id.
    ''' </summary>
    Private _newEntryDepartmentUID As Guid
    Public ReadOnly Property IsNewEntryDepartmentSet As Boolean
        Get
            Return Not _newEntryDepartmentUID = Nothing AndAlso Not _newEntryDepartmentUID = Guid.Empty
        End Get
    End Property
    ''' <summary>
    ''' Follows the same rule as the business id: True only for a non-empty project id.
    ''' </summary>
    Private _newEntryProjectUID As Guid
    Public ReadOnly Property IsNewEntryProjectSet As Boolean
        Get
            Return Not _newEntryProjectUID = Nothing AndAlso Not _newEntryProjectUID = Guid.Empty
        End Get
    End Property

    Private _newEntryBusinessName As String
    Private _newEntryDepartmentName As String
    ''' <summary>
    ''' Joins business and department names with a slash, for example "North" and "Sales" give
    ''' "North/Sales". A Nothing name leaves its side empty, as in "North/".
    ''' </summary>
    Public ReadOnly Property NewEntryRegionSettingName As String
        Get
            Return $"{_newEntryBusinessName}/{_newEntryDepartmentName}"
        End Get

    End Property

    Private _newEntryProjectName As String
    Public ReadOnly Property NewEntryProjectName As String
        Get
            Return _newEntryProjectName
        End Get
    End Property

    Private _newEntryProjectRtfTemplate As String
    Public ReadOnly Property NewEntryProjectDefaultRtfTemplate As String
        Get
            Return _newEntryProjectRtfTemplate
        End Get
    End Property
#End Region

#Region "States & Level"
    ''' <summary>
    ''' Exposed as IReadOnlyCollection so bindings get a read-only view, while the class keeps
    ''' filling the backing List.
    ''' </summary>
    Private _states As New List(Of FilterData(Of Guid))
    Public ReadOnly Property States As IReadOnlyCollection(Of FilterData(Of Guid))
        Get
            Return _states
        End Get
    End Property

    ''' <summary>
    ''' Same read-only exposure as States, here for the notification level choices.
    ''' </summary>
    Private _notificationLevels As New List(Of FilterData(Of NotificationLevel))
    Public ReadOnly Property NotificationLevels As IReadOnlyCollection(Of FilterData(Of NotificationLevel))
        Get
            Return _notificationLevels
        End Get
    End Property
#End Region

#Region "SupportEntrys"
    ''' <summary>
    ''' Replacing the whole collection raises SupportEntrys. Adding or removing entries is reported
    ''' by the ObservableCollection itself.
    ''' </summary>
    Private _supportEntrys As New ObservableCollection(Of SupportEntry)
    Public Property SupportEntrys As ObservableCollection(Of SupportEntry)
        Get
            Return _supportEntrys
        End Get
        Set
            If Not Object.Equals(_supportEntrys, value) Then

                _supportEntrys = value
                OnPropertyChanged("SupportEntrys")
            End If
        End Set
    End Property

    Private _selectedSupportEntry As SupportEntry
    Public Property SelectedSupportEntry As SupportEntry
        Get
            Return _selectedSupportEntry
        End Get
        Set
            ' The cascade below runs only when Object.Equals considers the new entry different
            ' from the current one. Selecting the same entry again does nothing.
            If Not Object.Equals(_selectedSupportEntry, value) Then

                _selectedSupportEntry = value

                ' The projections below all read _selectedSupportEntry, so they must be notified
                ' after the field is replaced. Without this, bound controls keep showing the
                ' previous entry's values.
                OnPropertyChanged("SelectedSupportEntry")
                OnPropertyChanged("IsSupportEntrySelected")

                OnPropertyChanged("SelectedSupportEntryRtfText")

                OnPropertyChanged("SelectedSupportEntryTitel")
                OnPropertyChanged("SelectedSupportEntryText")

                OnPropertyChanged("SelectedSupportEntryCustomerContactPhone")
                OnPropertyChanged("SelectedSupportEntryCustomerContactEmail")
                OnPropertyChanged("IsSelectedSupportEntryCustomerContactEmailValid")
                OnPropertyChanged("SelectedSupportEntryCustomerContactEmailValidateColor")

                OnPropertyChanged("SelectedSupportEntryCustomerName")
                OnPropertyChanged("SelectedSupportEntryCustomerPartnerName")

                OnPropertyChanged("SelectedSupportEntryStartDate")
                OnPropertyChanged("SelectedSupportEntryEndDate")
                OnPropertyChanged("IsSupportEntryEndDateSet")
                OnPropertyChanged("IsSupportEntryStartDateSet")
                OnPropertyChanged("SelectedSupportEntryStateUID")

                OnPropertyChanged("IsSupportEntryCustomerSet")
                OnPropertyChanged("IsSupportEntryCustomerPartnerSet")

                OnPropertyChanged("AllowDeleteSupportEntry")


                OnPropertyChanged("SelectedSupportEntryCreatorName")
                OnPropertyChanged("SelectedSupportEntryEditorName")

                OnPropertyChanged("SelectedSupportEntryCustomerContactNote")
                OnPropertyChanged("SelectedSupportEntryCustomerNameNote")
                OnPropertyChanged("SelectedSupportEntryCreationDate")

                OnPropertyChanged("SelectedSupportEntryProject")
                OnPropertyChanged("SelectedSupportEntryTaskKind")
                OnPropertyChanged("SelectedSupportEntryMarker")
                OnPropertyChanged("SelectedSupportEntryTicketID")

                OnPropertyChanged("EnableStartSupportEntryStartDate")
                OnPropertyChanged("IsSupportEntry")

                ' These two flags are cached fields rather than computed getters, so they are
                ' recomputed from the new entry here. With no entry both become False. This must
                ' happen before the notifications below so that readers see the new values.
                _isSupportEntrySettlementDateSet = value IsNot Nothing AndAlso value.SettlementDate.HasValue
                _isSupportEntryReminderDateSet = value IsNot Nothing AndAlso value.RemindDate.HasValue

                OnPropertyChanged("IsSupportEntrySettlementDateSet")
                OnPropertyChanged("IsSupportEntryRemindDateSet")

                ' Notification level, remind date and settlement date are refreshed last, after
                ' the flags they sit next to.
                OnPropertyChanged("SelectedSupportEntryNotificationLevel")
                OnPropertyChanged("SelectedSupportEntryRemindDate")
                OnPropertyChanged("SelectedSupportEntrySettlementDate")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The gate used by nearly every selected-entry property below.
    ''' </summary>
    Public ReadOnly Property IsSupportEntrySelected As Boolean
        Get
            Return _selectedSupportEntry IsNot Nothing
        End Get
    End Property


    ''' <summary>
    ''' Reads give an empty string while nothing is selected. Writes are stored and reported only
    ''' when an entry is selected and the text actually differs.
    ''' </summary>
    Public Property SelectedSupportEntryRtfText As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.RTFText
        End Get
        Set
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.RTFText, value) Then
                _selectedSupportEntry.RTFText = value

                OnSupportEntryChanged("SelectedSupportEntryRtfText")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Write-only: bindings can push plain text into the entry, but the view model offers no getter
    ''' for it. Writes while nothing is selected are dropped.
    ''' </summary>
    Public WriteOnly Property SelectedSupportEntryText As String
        Set
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.Text, value) Then
                _selectedSupportEntry.Text = value

                OnSupportEntryChanged("SelectedSupportEntryText")
            End If
        End Set
    End Property


    ''' <summary>
    ''' The title follows the same read and write pattern as the RTF text.
    ''' </summary>
    Public Property SelectedSupportEntryTitel As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.Titel
        End Get
        Set
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.Titel, value) Then
                _selectedSupportEntry.Titel = value

                OnSupportEntryChanged("SelectedSupportEntryTitel")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read-only here. The customer name can only change through other parts of the class, not by
    ''' binding.
    ''' </summary>
    Public ReadOnly Property SelectedSupportEntryCustomerName As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.CustomerName
        End Get

    End Property

    ''' <summary>
    ''' CustomerUID is a nullable id. Both Nothing and Guid.Empty count as no customer, and with no
    ''' selection the answer is False.
    ''' </summary>
    Public ReadOnly Property IsSupportEntryCustomerSet As Boolean
        Get
            If Not IsSupportEntrySelected Then Return False
            Return _selectedSupportEntry.CustomerUID IsNot Nothing AndAlso _selectedSupportEntry.CustomerUID <> Guid.Empty
        End Get
    End Property

    ''' <summary>
    ''' The contact partner id follows the same rule: Nothing or Guid.Empty means no partner.
    ''' </summary>
    Public ReadOnly Property IsSupportEntryCustomerPartnerSet As Boolean
        Get
            If Not IsSupportEntrySelected Then Return False
            Return _selectedSupportEntry.CustomerContactPartnerUID IsNot Nothing AndAlso _selectedSupportEntry.CustomerContactPartnerUID <> Guid.Empty
        End Get
    End Property

    Public ReadOnly Property SelectedSupportEntryCustomerPartnerName As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.CustomerContactPartnerName
        End Get

    End Property

    ''' <summary>
    ''' The null-conditional access plus If means a missing entry and a missing phone number both
    ''' produce an empty string.
    ''' </summary>
    Public ReadOnly Property SelectedSupportEntryCustomerContactPhone As String
        Get
            Return If(_selectedSupportEntry?.CustomerContactPartnerPhone, String.Empty)
        End Get
    End Property
    ''' <summary>
    ''' A missing entry and a missing address both yield STR_NOMAIL, so the view shows the hint
    ''' instead of an empty cell.
    ''' </summary>
    Public ReadOnly Property SelectedSupportEntryCustomerContactEmail As String
        Get
            Return If(_selectedSupportEntry?.CustomerContactPartnerEmail, STR_NOMAIL)
        End Get
    End Property

    ''' <summary>
    ''' Checks the cheap conditions first. Blank text or the STR_NOMAIL placeholder is invalid
    ''' without calling the validator, and only a real address reaches IsEmailValid. Example: with
    ''' no entry selected the email is STR_NOMAIL, so this returns False and the validator is never
    ''' touched.
    ''' </summary>
    Public ReadOnly Property IsSelectedSupportEntryCustomerContactEmailValid As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(SelectedSupportEntryCustomerContactEmail) AndAlso Not SelectedSupportEntryCustomerContactEmail = STR_NOMAIL AndAlso _validateEmailCommand.IsEmailValid(SelectedSupportEntryCustomerContactEmail)
        End Get
    End Property

    ''' <summary>
    ''' Maps the validity check to a background color: LightCoral for an invalid or missing address,
    ''' LightGreen for a valid one.
    ''' </summary>
    Public ReadOnly Property SelectedSupportEntryCustomerContactEmailValidateColor As Color
        Get
            If Not IsSelectedSupportEntryCustomerContactEmailValid Then Return Color.LightCoral
            Return Color.LightGreen
        End Get
    End Property


    Public Property SelectedSupportEntryStartDate As Date
        Get
            ' With no entry, the null-conditional yields Nothing and If substitutes Date.MinValue.
            ' IsSupportEntryStartDateSet reads that value as unset.
            Return If(_selectedSupportEntry?.StartDate, Date.MinValue)
        End Get
        Set

            ' A start date change also alters IsSupportEntryStartDateSet and
            ' EnableStartSupportEntryStartDate, so both are re-notified after the entry change is
            ' reported.
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.StartDate, value) Then
                _selectedSupportEntry.StartDate = value

                OnSupportEntryChanged("SelectedSupportEntryStartDate")

                OnPropertyChanged("IsSupportEntryStartDateSet")
                OnPropertyChanged("EnableStartSupportEntryStartDate")


            End If
        End Set
    End Property

    Public ReadOnly Property IsSupportEntryStartDateSet As Boolean
        Get
            If Not IsSupportEntrySelected Then Return False

            ' Comparing a Date with Nothing compares it with Date.MinValue, its default. A start
            ' date counts as set whenever it differs from that value.
            Return Not SelectedSupportEntryStartDate = Nothing
        End Get
    End Property

    Public Property SelectedSupportEntryEndDate As Date
        Get
            ' Here Nothing for a Date is Date.MinValue. A missing selection and a missing end date
            ' both come back as that value.
            If Not IsSupportEntrySelected Then Return Nothing

            ' The entry stores EndDate as nullable. Without a value the If expression yields
            ' Nothing, which is converted to Date.MinValue for the Date result.
            Return If(_selectedSupportEntry.EndDate.HasValue, _selectedSupportEntry.EndDate.Value, Nothing)
        End Get
        Set
            ' Object.Equals compares the boxed nullable end date with the boxed new date. A
            ' missing end date therefore differs from any date written, and the write goes
            ' through.
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.EndDate, value) Then
                _selectedSupportEntry.EndDate = value

                OnSupportEntryChanged("SelectedSupportEntryEndDate")

                ' The "is set" flag depends on the end date, so it is re-notified after every
                ' accepted write.
                OnPropertyChanged("IsSupportEntryEndDateSet")

            End If
        End Set
    End Property

    Public ReadOnly Property IsSupportEntryEndDateSet As Boolean
        Get
            If Not IsSupportEntrySelected Then Return False

            ' Uses the same Date.MinValue test as the start date. A missing end date and no
            ' selection both read as unset.
            Return Not SelectedSupportEntryEndDate = Nothing
        End Get
    End Property

    Public Property SelectedSupportEntryStateUID As Guid
        Get
            If Not IsSupportEntrySelected Then Return Guid.Empty

            ' A missing selection and a missing state both map to Guid.Empty.
            Return If(_selectedSupportEntry.StateUID.HasValue, _selectedSupportEntry.StateUID.Value, Guid.Empty)
        End Get
        Set
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.StateUID, value) Then
                _selectedSupportEntry.StateUID = value

                ' Runs after the new id is stored and before the change is reported, so it sees
                ' the new StateUID and its results are in place when listeners react.
                UpdateSelectedSupportEntryState()

                OnSupportEntryChanged("SelectedSupportEntryStateUID")

            End If
        End Set
    End Property

    Public ReadOnly Property SelectedSupportEntryCreatorName As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.CreatorName
        End Get
    End Property

    Public ReadOnly Property SelectedSupportEntryCreationDate As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            ' The format gives the abbreviated weekday, then two-digit day, month and year
            ' separated by dots. The weekday name follows the current culture.
            Return _selectedSupportEntry.CreationDay.ToString("ddd dd.MM.yy")
        End Get
    End Property

    Public ReadOnly Property SelectedSupportEntryEditorName As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.EditorName
        End Get
    End Property


    ''' <summary>
    ''' Entries added during this session are kept here. Only these may be deleted, as
    ''' AllowDeleteSupportEntry checks membership of the selected entry.
    ''' </summary>
    Private _addedSupportEntrys As New List(Of SupportEntry)
    Public ReadOnly Property AllowDeleteSupportEntry As Boolean
        Get
            ' Nothing converts to False for the Boolean result, so deletion is disallowed when
            ' nothing is selected.
            If Not IsSupportEntrySelected Then Return Nothing
            Return _addedSupportEntrys.Contains(_selectedSupportEntry)
        End Get
    End Property

    ''' <summary>
    ''' This note and the contact note below use the same pattern: an empty string without a
    ''' selection, and writes reported through OnSupportEntryChanged.
    ''' </summary>
    Public Property SelectedSupportEntryCustomerNameNote As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.CustomerNameNote
        End Get
        Set
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.CustomerNameNote, value) Then
                _selectedSupportEntry.CustomerNameNote = value
                OnSupportEntryChanged("SelectedSupportEntryCustomerNameNote")
            End If
        End Set
    End Property

    Public Property SelectedSupportEntryCustomerContactNote As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.CustomerContactNote
        End Get
        Set
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.CustomerContactNote, value) Then
                _selectedSupportEntry.CustomerContactNote = value
                OnSupportEntryChanged("SelectedSupportEntryCustomerContactNote")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shows the entry's ProjectLong text. Read-only, so the project cannot be changed through this
    ''' binding.
    ''' </summary>
    Public ReadOnly Property SelectedSupportEntryProject As String
        Get
            If Not IsSupportEntrySelected Then Return String.Empty
            Return _selectedSupportEntry.ProjectLong
        End Get
    End Property


    Public Property SelectedSupportEntryTaskKind As TaskArten
        Get
            ' Kundensupport is the fallback kind reported while no entry is selected.
            If Not IsSupportEntrySelected Then Return TaskArten.Kundensupport
            Return _selectedSupportEntry.TaskTyp
        End Get
        Set
            If IsSupportEntrySelected AndAlso Not Object.Equals(_selectedSupportEntry.TaskTyp, value) Then
                _selectedSupportEntry.TaskTyp = value
                OnSupportEntryChanged("SelectedSupportEntryTaskKind")
            End If
        End Set
    End Property

#End Region

#Region "SupportEntry - Settlement & Remind"
    ''' <summary>
    ''' Both flags are recalculated whenever SelectedSupportEntry changes, from SettlementDate and
    ''' RemindDate of the new entry.
    ''' </summary>
    Private _isSupportEntrySettlementDateSet As Boolean


    Private _isSupportEntryReminderDateSet As Boolean

#End Region

#Region "Search Customer in Support"
    Private _searchPhoneNumber As String


    Private _searchResultCustomerUID As Guid
    Private _searchResultCustomerPartnerUID As Guid
    ''' <summary>
    ''' Starts as an empty list, so code that reads it before any search finds no results rather
    ''' than Nothing.
    ''' </summary>
    Private _customerSearchResults As New List(Of SupportCustomerSearchResult)

#End Region

#Region "Customer"

    ''' <summary>
    ''' The customer detail lists are created empty up front rather than left as Nothing.
    ''' </summary>
    Private _customerPartner As New List(Of SupportCustomerInfo.CustomerPartner)

    Private _customerContractItems As New List(Of SupportCustomerInfo.ContractItem)

    Private _customerMails As New List(Of SupportCustomerInfo.CustomerMail)


    Private _customerTasks As New List(Of SupportCustomerInfo.CustomerTask)
    Private _selectedCustomerTask As SupportCustomerInfo.CustomerTask

    Private _allCustomerTaskActions As New List(Of SupportCustomerInfo.CustomerTaskAction)

    ''' <summary>
    ''' Unlike the lists above, _notes and _sequelTasks start as Nothing until something assigns
    ''' them.
    ''' </summary>
    Private _notes As ObservableCollection(Of Note)
    Private _selectedNote As Note

    Private _sequelTasks As ObservableCollection(Of TaskData)

#End Region

#Region "Recall"
    Private _recallWindowTitel As String

    Private _recallSupportEntryTitel As String
    Private _recallSupportEntryText As String

    Private _recallNotificationLevel As NotificationLevel

    Private _recallFromUID As Guid
    Private _recallFromName As String
    Private _recallFromShortName As String
    Private _recallFromImage As Byte()

    Private _recallDue As Date

    ''' <summary>
    ''' The reminder choices pair a display name with a TimeSpan and start as an empty list.
    ''' </summary>
    Private _recallReminderValues As New List(Of NameValuePair(Of TimeSpan))


    Private _selectedRecallReminderValue As TimeSpan

#End Region

#Region "FilterRegion"
    ''' <summary>
    ''' Stored exactly as passed to the constructor. No copy is taken and Nothing is accepted.
    ''' </summary>
    Private _globalFilterBusinessIds As IEnumerable(Of Guid)
    Private _globalFilterDepartmentIds As IEnumerable(Of Guid)
#End Region

    Private _visibilityLevel As HumanResourcesEnums.Sichtbarkeitslevel
    Private notifiedTasks As New List(Of Guid)

    ''' <summary>
    ''' Command objects injected through the constructor. Only CreateNoteCommand is optional there.
    ''' </summary>
    Private _selectCustomerResultCommand As ISelectCustomerResultCommand
    Private _selectRegionCommand As ISelectRegionCommand
    Private _selectProjectCommand As ISelectProjectCommand
    Private _selectCustomerCommand As ISelectCustomerCommand
    Private _selectCustomerContactPartnerCommand As ISelectCustomerContactPersonCommand
    Private _editRTFCommand As IEditRtfTextCommand
    Private _selectEditorCommand As ISelectEditorCommand
    Private _createNoteCommand As ICreateNoteCommand
    Private _createTaskCommand As ICreateTaskCommand
    Private _editCustomerCommand As IEditCustomerCommand
    Private _writeMailCommand As IWriteMailCommand

    ''' <summary>
    ''' Only ContextFactory is rejected when Nothing. All other arguments are stored as given, and
    ''' CreateNoteCommand defaults to Nothing when omitted.
    ''' </summary>
    Public Sub New(
                  ContextFactory As Func(Of Entities),
                  ExceptionHandler As IExceptionHandler,
                  EnumNamesService As IEnumNamesService,
                  SupportEntryUnitOfWork As ISupportUnitOfWork,
                  SelectRegionCommand As ISelectRegionCommand,
                  SelectProjectCommand As ISelectProjectCommand,
                  SelectCustomerCommand As ISelectCustomerCommand,
                  SelectCustomerContactPartnerCommand As ISelectCustomerContactPersonCommand,
                  EditRtfCommand As IEditRtfTextCommand,
                  SelectEditorCommand As ISelectEditorCommand,
                  SelectCustomerResultCommand As ISelectCustomerResultCommand,
                  CreateTaskCommand As ICreateTaskCommand,
                  EditCustomerCommand As IEditCustomerCommand,
                  ValidateEmailCommand As IValidateEmailCommand,
                  WriteMailCommand As IWriteMailCommand,
                  GenerateTaskTicketCommand As IGenerateTaskTicketCommand,
                  UserEmploymentUID As Guid,
                  UserVisibility As Sichtbarkeitslevel,
                  BusinessIds As IEnumerable(Of Guid),
                  DepartmentIds As IEnumerable(Of Guid),
                  Optional CreateNoteCommand As ICreateNoteCommand = Nothing)
        ' Checked before any field is assigned, so a Nothing factory aborts construction with no
        ' partial state kept.
        If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))

        _contextFactory = ContextFactory

        _userEmploymentUID = UserEmploymentUID


        _globalFilterBusinessIds = BusinessIds
        _globalFilterDepartmentIds = DepartmentIds

        _exceptionHandler = ExceptionHandler
        _enumNamesService = EnumNamesService
        _supportEntryUnitOfWork = SupportEntryUnitOfWork
        _selectRegionCommand = SelectRegionCommand
        _selectProjectCommand = SelectProjectCommand
        _selectCustomerCommand = SelectCustomerCommand
        _editCustomerCommand = EditCustomerCommand
        _selectCustomerContactPartnerCommand = SelectCustomerContactPartnerCommand
        _selectEditorCommand = SelectEditorCommand
        _editRTFCommand = EditRtfCommand
        _selectCustomerResultCommand = SelectCustomerResultCommand
        _createTaskCommand = CreateTaskCommand
        _createNoteCommand = CreateNoteCommand
        _validateEmailCommand = ValidateEmailCommand
        _writeMailCommand = WriteMailCommand
        _generateTaskTicketCommand = GenerateTaskTicketCommand

        ' CreateList receives two functions: one maps each TaskMarkierungen value to its display
        ' name through EnumNamesService, and the other gives its integer with CInt(x.Value).
        Dim items = NameValuePair(Of TaskMarkierungen).CreateList(Function(x) EnumNamesService.GetName(x), Function(x) CInt(x.Value))

        ' Wrapped read-only so the marker list built here stays fixed for the view model's
        ' lifetime.
        _taskMarkers = New ReadOnlyCollection(Of NameValuePair(Of TaskMarkierungen))(items)
    End Sub


    ''' <summary>
    ''' Raised to ask the view to select a support entry in its grid, using the
    ''' SelectSupportEntryinGridEventHandler delegate signature.
    ''' </summary>
    Public Event SelectSupportEntryinGrid As SelectSupportEntryinGridEventHandler

End Class
End Namespace
