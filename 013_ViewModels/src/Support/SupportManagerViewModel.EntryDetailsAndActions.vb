' Partial view model that exposes the selected support entry's marker, dates, notification level
' and ticket ID, together with customer lookups, notes, sequel tasks and recall-dialog fields, to
' a bound view, and holds the actions that add, delete and edit support entries. Edits to the
' selected entry are registered through SetSupportEntryChanged, which marks the entry as changed
' in the unit of work's SupportEntrys repository, sets _hasChanges and raises HasChanges. New
' sequel and recall entries are added to the unit of work, to the visible _supportEntrys list and
' to _addedSupportEntrys, and are then passed to the grid through the SelectSupportEntryinGrid
' event. CreateRecallRequest reads the recall fields, which InitializeRecallWindowData and
' SetUpNewRecall fill beforehand. Actions that call other commands set IsBusy, reset it in
' Finally, and report failures to _exceptionHandler with a German message and the method name.
Imports Models.Common
Imports System.Collections.ObjectModel
Imports Models.Enums
Imports ServiceInterfaces
Imports Models.Transfer
Imports Models.Support
Imports Models.Notes
Imports Models.TaskManagement
Imports ViewModels.EventHandle
Imports Models.CustomerManagement
Imports MailExtension
Imports NodaTime
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports HumanResourcesEnums

Namespace Support

    Partial Public Class SupportManagerViewModel
        Inherits ViewModelBase

#Region "Selected SupportEntry"
        Public Property SelectedSupportEntryMarker As TaskMarkierungen
            Get
                ' The null-conditional makes Mark nullable, so with no entry selected
                ' GetValueOrDefault returns the enum's zero value instead of throwing.
                Return (_selectedSupportEntry?.Mark).GetValueOrDefault()
            End Get
            Set(value As TaskMarkierungen)
                ' Writes are ignored when nothing is selected or the mark is unchanged, so
                ' re-setting the same mark does not flag the entry as changed.
                If Not IsNothing(_selectedSupportEntry) AndAlso Not _selectedSupportEntry.Mark = value Then
                    _selectedSupportEntry.Mark = value
                    ' Called without an argument, so CallerMemberName passes
                    ' "SelectedSupportEntryMarker" as the property to notify.
                    OnSupportEntryChanged()
                End If
            End Set
        End Property
        Public ReadOnly Property SelectedSupportEntryTicketID As String
            Get
                ' Returns an empty string rather than Nothing when no entry is selected, so a
                ' bound text never sees a null reference.
                Return If(Not IsSupportEntrySelected, String.Empty, _selectedSupportEntry.TicketID)
            End Get
        End Property

        Public ReadOnly Property IsSupportEntry As Boolean
            Get
                ' False both when nothing is selected and when the selected entry's TaskTyp is
                ' anything other than Support.
                Return If(Not IsSupportEntrySelected, False, _selectedSupportEntry.TaskTyp = TaskArten.Support)
            End Get
        End Property

        Public ReadOnly Property EnableStartSupportEntryStartDate As Boolean
            Get
                ' Enabled only while the selected entry has no StartDate; once
                ' SetSupportEntryStartDate has stored a value, this turns false.
                Return If(Not IsSupportEntrySelected, False, Not _selectedSupportEntry.StartDate.HasValue)
            End Get
        End Property
        ''' <summary>
        ''' Marks the selected entry changed first, then notifies; because CallerMemberName supplies
        ''' the name, this must be called from inside the setter of the property whose binding
        ''' should refresh.
        ''' </summary>
        Private Sub OnSupportEntryChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            SetSupportEntryChanged()
            OnPropertyChanged(propertyName)
        End Sub

        ''' <summary>
        ''' Flag behind a "settlement date set" checkbox; it reads false without a selection.
        ''' Clearing it also wipes SettlementDate and registers the change, while setting it changes
        ''' only the flag, so a date is stored only when SelectedSupportEntrySettlementDate is next
        ''' written.
        ''' </summary>
        Public Property IsSupportEntrySettlementDateSet As Boolean
            Get
                Return If(Not IsSupportEntrySelected, False, _isSupportEntrySettlementDateSet)
            End Get
            Set(value As Boolean)
                If Not Object.Equals(_isSupportEntrySettlementDateSet, value) Then
                    _isSupportEntrySettlementDateSet = value
                    OnPropertyChanged()
                    If Not value Then
                        _selectedSupportEntry.SettlementDate = Nothing
                        SetSupportEntryChanged()
                    End If
                End If
            End Set
        End Property
        Public Property SelectedSupportEntrySettlementDate As Date
            Get
                ' With no stored date the getter shows Date.Now so a date picker always has a
                ' value; with no selection, Nothing becomes the default Date value.
                Return If(Not IsSupportEntrySelected, Nothing, If(_selectedSupportEntry.SettlementDate Is Nothing, Date.Now, _selectedSupportEntry.SettlementDate.Value))
            End Get
            Set(value As Date)
                If Not Object.Equals(_selectedSupportEntry.SettlementDate, value) Then
                    ' The value is stored only while the checkbox flag is on; otherwise Nothing is
                    ' stored, yet the change is still announced and registered.
                    If _isSupportEntrySettlementDateSet Then
                        _selectedSupportEntry.SettlementDate = value
                    Else
                        _selectedSupportEntry.SettlementDate = Nothing
                    End If
                    OnPropertyChanged()
                    SetSupportEntryChanged()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as the settlement flag: turning the reminder flag off clears RemindDate and
        ''' registers the change, while turning it on waits for the next date write.
        ''' </summary>
        Public Property IsSupportEntryRemindDateSet As Boolean
            Get
                Return If(Not IsSupportEntrySelected, False, _isSupportEntryReminderDateSet)
            End Get
            Set(value As Boolean)
                If Not Object.Equals(_isSupportEntryReminderDateSet, value) Then
                    _isSupportEntryReminderDateSet = value
                    OnPropertyChanged()
                    If Not value Then
                        _selectedSupportEntry.RemindDate = Nothing
                        SetSupportEntryChanged()
                    End If
                End If
            End Set
        End Property

        Public Property SelectedSupportEntryRemindDate As Date
            Get
                ' Falls back to Date.Now when no reminder date is stored and to the default Date
                ' when nothing is selected, like the settlement date getter.
                Return If(Not IsSupportEntrySelected, Nothing, If(_selectedSupportEntry.RemindDate Is Nothing, Date.Now, _selectedSupportEntry.RemindDate.Value))
            End Get
            Set(value As Date)
                If Not Object.Equals(_selectedSupportEntry.RemindDate, value) Then
                    ' Only a set reminder flag lets the chosen date through; otherwise RemindDate
                    ' is stored as Nothing.
                    If _isSupportEntryReminderDateSet Then
                        _selectedSupportEntry.RemindDate = value
                    Else
                        _selectedSupportEntry.RemindDate = Nothing
                    End If
                    OnPropertyChanged()
                    SetSupportEntryChanged()
                End If
            End Set
        End Property

        Public Property SelectedSupportEntryNotificationLevel As NotificationLevel
            Get
                ' NotificationLevel.None stands in for the level when nothing is selected.
                Return If(Not IsSupportEntrySelected, NotificationLevel.None, _selectedSupportEntry.NotificationLevel)
            End Get
            Set(value As NotificationLevel)
                If Not Object.Equals(_selectedSupportEntry.NotificationLevel, value) Then
                    _selectedSupportEntry.NotificationLevel = value
                    OnPropertyChanged()
                    SetSupportEntryChanged()
                End If
            End Set
        End Property

#End Region


#Region "CustomerInfo"
        Public Property SearchPhoneNumber As String
            Get
                Return _searchPhoneNumber
            End Get
            Set(value As String)
                ' Raises PropertyChanged only when the text actually differs, the same guard every
                ' simple setter in this class uses.
                If Not Object.Equals(_searchPhoneNumber, value) Then
                    _searchPhoneNumber = value
                    OnPropertyChanged()
                End If
            End Set
        End Property
        Public ReadOnly Property IsSearchPhoneNumberSet As Boolean
            Get
                ' True once the search text contains any non-whitespace character; empty, Nothing
                ' or blanks give false.
                Return Not String.IsNullOrWhiteSpace(_searchPhoneNumber)
            End Get
        End Property

        'Customer Search
        Public ReadOnly Property CustomerSearchResult As IReadOnlyCollection(Of SupportCustomerSearchResult)
            Get
                ' The field is handed out as a read-only view; ClearCustomerSearchResults empties
                ' it in place and then raises CustomerSearchResult so bindings re-read it.
                Return _customerSearchResults
            End Get
        End Property

        'Selected Customer Partner
        Public ReadOnly Property CustomerPartner As IReadOnlyCollection(Of SupportCustomerInfo.CustomerPartner)
            Get
                Return _customerPartner
            End Get
        End Property

        'Selected Customer Contractitems
        Public ReadOnly Property CustomerContractItems As IReadOnlyCollection(Of SupportCustomerInfo.ContractItem)
            Get
                Return _customerContractItems
            End Get
        End Property

        'Selected Customer Mails
        Public ReadOnly Property CustomerMails As IReadOnlyCollection(Of SupportCustomerInfo.CustomerMail)
            Get
                Return _customerMails
            End Get
        End Property

        'Selected Customer Tasks
        Public ReadOnly Property CustomerTasks As IReadOnlyCollection(Of SupportCustomerInfo.CustomerTask)
            Get
                Return _customerTasks
            End Get
        End Property
#Region "CustomerTaskDetail"

        Public Property SelectedCustomerTask As SupportCustomerInfo.CustomerTask
            Get
                Return _selectedCustomerTask
            End Get
            Set(value As SupportCustomerInfo.CustomerTask)
                ' Along with the task itself, SelectedCustomerTaskActions is announced because
                ' that list is computed from the selected task on each read.
                If Not Object.Equals(_selectedCustomerTask, value) Then
                    _selectedCustomerTask = value
                    OnPropertyChanged()
                    OnPropertyChanged("SelectedCustomerTaskActions")
                End If
            End Set
        End Property

        Public ReadOnly Property IsCustomerTaskSelected As Boolean
            Get
                Return Not IsNothing(_selectedCustomerTask)
            End Get
        End Property

        Public ReadOnly Property SelectedCustomerTaskActions As IReadOnlyCollection(Of SupportCustomerInfo.CustomerTaskAction)
            Get
                ' Builds a new list on each read by keeping the entries of _allCustomerTaskActions
                ' whose TaskUID equals the selected task's; for example, with three actions of
                ' which two belong to task A, selecting A yields those two. With no task selected
                ' an empty list is returned.
                Return If(Not IsCustomerTaskSelected, New List(Of SupportCustomerInfo.CustomerTaskAction), _allCustomerTaskActions.Where(Function(s) s.TaskUID = _selectedCustomerTask.TaskUID).ToList)
            End Get

        End Property

#End Region 'CustomerTaskDetail

#End Region 'CustomerInfo


#Region "Notes"
        Public Property Notes As ObservableCollection(Of Note)
            Get
                Return _notes
            End Get
            Private Set(value As ObservableCollection(Of Note))
                If Not Object.Equals(_notes, value) Then
                    _notes = value
                    OnPropertyChanged()
                    ' Replacing the collection selects its first note, or Nothing for an empty or
                    ' Nothing collection, which in turn refreshes CanDeleteNote.
                    SelectedNote = If(Not IsNothing(value), value.FirstOrDefault, Nothing)
                End If
            End Set
        End Property
        Public Property SelectedNote As Note
            Get
                Return _selectedNote
            End Get
            Set(value As Note)
                If Not Object.Equals(_selectedNote, value) Then
                    _selectedNote = value
                    OnPropertyChanged()
                    ' CanDeleteNote depends on the selected note's creator, so it is raised
                    ' whenever the selection changes.
                    OnPropertyChanged("CanDeleteNote")

                End If
            End Set
        End Property
#End Region

        Public Property SequelTasks As ObservableCollection(Of TaskData)
            Get
                Return _sequelTasks
            End Get
            Private Set(value As ObservableCollection(Of TaskData))
                ' Only a different collection reference raises PropertyChanged; changes inside the
                ' same collection are left to the collection's own notifications.
                If Not Object.Equals(_sequelTasks, value) Then
                    _sequelTasks = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

#Region "Recall"

        ''' <summary>
        ''' The recall fields from here on are filled by InitializeRecallWindowData and
        ''' SetUpNewRecall, edited in the recall dialog, and read by CreateRecallRequest to build
        ''' the callback entry.
        ''' </summary>
        Public Property RecallWindowTitel As String
            Get
                Return _recallWindowTitel
            End Get
            Set(value As String)
                If Not Object.Equals(_recallWindowTitel, value) Then
                    _recallWindowTitel = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public Property RecallSupportEntryTitel As String
            Get
                Return _recallSupportEntryTitel
            End Get
            Set(value As String)
                If Not Object.Equals(_recallSupportEntryTitel, value) Then
                    _recallSupportEntryTitel = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public Property RecallSupportEntryText As String
            Get
                Return _recallSupportEntryText
            End Get
            Set(value As String)
                If Not Object.Equals(_recallSupportEntryText, value) Then
                    _recallSupportEntryText = value
                    OnPropertyChanged()
                End If
            End Set
        End Property
        Public Property RecallNotificationLevel As NotificationLevel
            Get
                Return _recallNotificationLevel
            End Get
            Set(value As NotificationLevel)
                If Not Object.Equals(_recallNotificationLevel, value) Then
                    _recallNotificationLevel = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' UID of the person the callback is assigned to; CreateRecallRequest uses it as the new
        ''' entry's EditorUID.
        ''' </summary>
        Public Property RecallFromUID As Guid
            Get
                Return _recallFromUID
            End Get
            Set(value As Guid)
                If Not Object.Equals(_recallFromUID, value) Then
                    _recallFromUID = value
                    OnPropertyChanged()
                End If
            End Set
        End Property
        Public Property recallFromName As String
            Get
                Return _recallFromName
            End Get
            Set(value As String)
                If Not Object.Equals(_recallFromName, value) Then
                    _recallFromName = value
                    OnPropertyChanged()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Due time of the callback: CreateRecallRequest stores it as SettlementDate and
        ''' PlannedEnd, and subtracts SelectedRecallReminderValue from it for RemindDate and
        ''' PlannedStart.
        ''' </summary>
        Public Property RecallDue As Date
            Get
                Return _recallDue
            End Get
            Set(value As Date)
                If Not Object.Equals(_recallDue, value) Then
                    _recallDue = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property RecallReminderValues As IReadOnlyCollection(Of NameValuePair(Of TimeSpan))
            Get
                ' Filled by LoadRecallReminderValues; offers the reminder offsets the dialog can
                ' choose from.
                Return _recallReminderValues
            End Get
        End Property
        Public Property SelectedRecallReminderValue As TimeSpan
            Get
                ' Time span subtracted from RecallDue to get the reminder and planned start of a
                ' recall entry.
                Return _selectedRecallReminderValue
            End Get
            Set(value As TimeSpan)
                If Not Object.Equals(_selectedRecallReminderValue, value) Then
                    _selectedRecallReminderValue = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

#End Region 'Recall

#Region "load"

        Private Sub LoadNotificationLevels()
            ' Creates one FilterData per NotificationLevel value, with display names from
            ' _enumNamesService, in the enum's value order.
            Dim data = [Enum].GetValues(GetType(NotificationLevel)).Cast(Of NotificationLevel).Select(Function(e) New FilterData(Of NotificationLevel) With {.Name = _enumNamesService.GetName(e), .Value = e}).ToList
            _notificationLevels = data

            ' The backing field is assigned directly, so NotificationLevels has to be raised by
            ' name here.
            OnPropertyChanged("NotificationLevels")
        End Sub
        Private Sub LoadTaskKinds()
            ' Every TaskArten value becomes a filter entry, and only TaskArten.Support starts with
            ' IsSelected set to true.
            Dim data = [Enum].GetValues(GetType(TaskArten)).Cast(Of TaskArten).Select(Function(e) New FilterData(Of TaskArten) With {.Name = _enumNamesService.GetName(e), .Value = e, .IsSelected = e = TaskArten.Support}).ToList
            FilterTaskKinds = New ObservableCollection(Of FilterData(Of TaskArten))(data)
        End Sub
#End Region 'load

#Region "Customer Info"
        Public Sub ClearCustomerSearchResults()
            _customerSearchResults.Clear()
            OnPropertyChanged("CustomerSearchResult")
        End Sub
#End Region 'Customer Info

#Region "Initialize"

        Private Sub InitializeRecallWindowData()
            ' By default the callback is assigned to the current user; short name and image go
            ' straight into fields because they have no properties, and CreateRecallRequest copies
            ' them into the editor fields.
            RecallFromUID = _userEmploymentUID
            recallFromName = _creatorName
            _recallFromShortName = _creatorShortName
            _recallFromImage = _creatorImage
            ' LoadRecallReminderValues appends without clearing, so each further call adds the
            ' five offsets again.
            LoadRecallReminderValues()
        End Sub

        Private Sub LoadRecallReminderValues()
            Try
                ' Five offsets in ascending order, from five minutes to one hour; the first
                ' argument is only the display label.
                _recallReminderValues.Add(New NameValuePair(Of TimeSpan)("5 Min", New TimeSpan(0, 5, 0)))
                _recallReminderValues.Add(New NameValuePair(Of TimeSpan)("10 Min", New TimeSpan(0, 10, 0)))
                _recallReminderValues.Add(New NameValuePair(Of TimeSpan)("15 Min", New TimeSpan(0, 15, 0)))
                _recallReminderValues.Add(New NameValuePair(Of TimeSpan)("30 Min", New TimeSpan(0, 30, 0)))
                _recallReminderValues.Add(New NameValuePair(Of TimeSpan)("1 Std", New TimeSpan(1, 0, 0)))

                ' Preselects the first entry, five minutes, by writing the field directly, so no
                ' SelectedRecallReminderValue notification is raised here.
                _selectedRecallReminderValue = _recallReminderValues.FirstOrDefault.Value
                OnPropertyChanged("RecallReminderValues")
            Catch ex As Exception
                ' Errors are passed to _exceptionHandler instead of being rethrown, so
                ' initialization continues without reminder values.
                _exceptionHandler.HandleException("Fehler beim laden der Erinnerungs-Zeitpunkte", ex, "LoadRecallReminderValues")
            End Try
        End Sub


#End Region 'Initialize
        Public Sub TimerAction()

        End Sub

        Private Function GetFilterDataValues(FilterData As IEnumerable(Of FilterData(Of Guid))) As IEnumerable(Of Guid)
            ' Returns the Value of each entry with IsSelected true, copied into a list so later
            ' toggles do not change the result; no selected entries give an empty list.
            Return FilterData.Where(Function(s) s.IsSelected).Select(Function(s) s.Value).ToList
        End Function

        Public Sub SetDefaultRtfTemplate()
            ' Overwrites whatever RTF text the selected entry has with the new-entry template and
            ' needs a selected entry.
            _selectedSupportEntry.RTFText = _newEntryProjectRtfTemplate
            OnPropertyChanged("SelectedSupportEntryRtfText")
        End Sub

        ''' <summary>
        ''' Works on any entry passed in, not only the selected one; Nothing is ignored, otherwise
        ''' the entry is marked changed and HasChanges is raised.
        ''' </summary>
        Public Sub MarkSupportEntry(entry As SupportEntry, mark As TaskMarkierungen)
            If Not IsNothing(entry) Then
                entry.Mark = mark
                _supportEntryUnitOfWork.SupportEntrys.MarkAsChanged(entry)
                _hasChanges = True
                OnPropertyChanged("HasChanges")
            End If
        End Sub

        Public Sub SetSupportEntryStartDate()
            ' Assigned through the property rather than on the entry, so that property's own
            ' change handling takes effect.
            SelectedSupportEntryStartDate = Date.Now
        End Sub

        Private Sub SetSupportEntryChanged()
            ' Without a selected entry nothing is registered and HasChanges is left as it is.
            If IsSupportEntrySelected Then
                _supportEntryUnitOfWork.SupportEntrys.MarkAsChanged(_selectedSupportEntry)
                _hasChanges = True
                OnPropertyChanged("HasChanges")
            End If
        End Sub

#Region "Update Actions"


        Private Sub SelectSupportEntry(entry As SupportEntry)
            ' The grid selection is requested through an event; the handler decides how the entry
            ' gets selected.
            RaiseEvent SelectSupportEntryinGrid(Me, entry)
        End Sub

        Public Sub AddNewSequelSupportEntry()
            If IsSupportEntrySelected Then
                Try
                    IsBusy = True

                    ' A sequel copies customer and contact from the selected entry and points
                    ' ParentUID at its TaskUID, takes business, department and project from the
                    ' new-entry defaults, leaves StateUID at Guid.Empty and makes the current user
                    ' both creator and editor. The ticket ID is generated from the user and the
                    ' number of entries already added in this view model, e.g. with two unsaved
                    ' additions the count passed is 2.
                    Dim newEntry As New SupportEntry With {.BusinessUID = _newEntryBusinessUID,
                    .DepartmentUID = _newEntryDepartmentUID,
                    .ProjectUID = _newEntryProjectUID,
                    .StateUID = Guid.Empty,
                    .CustomerUID = _selectedSupportEntry.CustomerUID,
                    .CustomerName = _selectedSupportEntry.CustomerName,
                    .CustomerContactPartnerUID = _selectedSupportEntry.CustomerContactPartnerUID,
                    .CustomerContactPartnerName = _selectedSupportEntry.CustomerContactPartnerName,
                    .CustomerContactPartnerPhone = _selectedSupportEntry.CustomerContactPartnerPhone,
                    .CreationDay = Date.Now,
                    .CreatorImage = _creatorImage,
                    .CreatorName = _creatorName,
                    .CreatorShortName = _creatorShortName,
                    .CreatorUID = _userEmploymentUID,
                    .EditorUID = _userEmploymentUID,
                    .EditorImage = _creatorImage,
                    .EditorName = _creatorName,
                    .EditorShort = _creatorShortName,
                    .ParentUID = _selectedSupportEntry.TaskUID,
                    .TaskUID = Guid.NewGuid,
                    .TaskTyp = TaskArten.Support,
                    .Titel = STR_NEWSUPPORTENTRYTITEL,
                    .TicketID = _generateTaskTicketCommand.GetNewTicketID(_userEmploymentUID, _addedSupportEntrys.Count),
                    .StartDate = Date.Now}

                    ' The entry is added to the unit of work, to _supportEntrys for the grid and
                    ' to _addedSupportEntrys, which keeps CanCreateNote false for it while it
                    ' stays in that list.
                    _supportEntryUnitOfWork.SupportEntrys.Add(newEntry)
                    _supportEntrys.Add(newEntry)
                    _addedSupportEntrys.Add(newEntry)
                    ' SupportEntrys is raised before the selection request so the grid already
                    ' holds the new row when asked to select it.
                    OnPropertyChanged("SupportEntrys")
                    SelectSupportEntry(newEntry)
                Catch ex As Exception
                    _exceptionHandler.HandleException("Fehler beim hinzufügen", ex, "AddNewSequelSupportEntry")
                Finally
                    ' Reset in Finally so a failed creation never leaves the view stuck busy.
                    IsBusy = False
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Reminder and planned start are RecallDue minus the chosen offset, while settlement and
        ''' planned end equal RecallDue; for example, a due time of 14:00 with a 15-minute offset
        ''' gives RemindDate and PlannedStart of 13:45 and SettlementDate and PlannedEnd of 14:00.
        ''' Title, RTF text and notification level come from the recall fields.
        ''' </summary>
        Public Sub CreateRecallRequest()
            If IsSupportEntrySelected Then
                Try
                    IsBusy = True
                    ' The callback is assigned to the recall-from person as editor, while the
                    ' current user stays the creator. StateUID is the first task state whose
                    ' InternalValue is Wartend, or Nothing if there is none.
                    Dim newEntry As New SupportEntry With {.BusinessUID = _newEntryBusinessUID,
                    .DepartmentUID = _newEntryDepartmentUID,
                    .ProjectUID = _newEntryProjectUID,
                    .StateUID = _supportEntryUnitOfWork.States.GetStates(StatuswerteTypen.Task, False).FirstOrDefault(Function(s) s.InternalValue = AufgabenStatusInternals.Wartend)?.StateUID,
                    .CustomerUID = _selectedSupportEntry.CustomerUID,
                    .CustomerName = _selectedSupportEntry.CustomerName,
                    .CustomerContactPartnerUID = _selectedSupportEntry.CustomerContactPartnerUID,
                    .CustomerContactPartnerName = _selectedSupportEntry.CustomerContactPartnerName,
                    .CustomerContactPartnerPhone = _selectedSupportEntry.CustomerContactPartnerPhone,
                    .CreationDay = Date.Now,
                    .CreatorImage = _creatorImage,
                    .CreatorName = _creatorName,
                    .CreatorShortName = _creatorShortName,
                    .CreatorUID = _userEmploymentUID,
                    .EditorUID = _recallFromUID,
                    .EditorImage = _recallFromImage,
                    .EditorName = _recallFromName,
                    .EditorShort = _recallFromShortName,
                    .ParentUID = _selectedSupportEntry.TaskUID,
                    .TaskUID = Guid.NewGuid,
                    .TaskTyp = TaskArten.Support,
                    .Titel = _recallSupportEntryTitel,
                    .RTFText = _recallSupportEntryText,
                    .TicketID = _generateTaskTicketCommand.GetNewTicketID(_userEmploymentUID, _addedSupportEntrys.Count),
                    .RemindDate = _recallDue.Subtract(_selectedRecallReminderValue),
                    .SettlementDate = _recallDue,
                    .PlannedStart = _recallDue.Subtract(_selectedRecallReminderValue),
                    .PlannedEnd = _recallDue,
                    .NotificationLevel = _recallNotificationLevel}

                    ' Registered and selected in the same order as in AddNewSequelSupportEntry.
                    _supportEntryUnitOfWork.SupportEntrys.Add(newEntry)
                    _supportEntrys.Add(newEntry)
                    _addedSupportEntrys.Add(newEntry)
                    OnPropertyChanged("SupportEntrys")
                    SelectSupportEntry(newEntry)

                Catch ex As Exception
                    _exceptionHandler.HandleException("Fehler beim hinzufügen", ex, "CreateRecallRequest")
                Finally
                    IsBusy = False
                End Try
            End If
        End Sub

        Public Sub DeleteSupportEntry()
            ' The selected entry is removed from the unit of work, the added-entries list and the
            ' visible list, then the change is registered so HasChanges turns true.
            _supportEntryUnitOfWork.SupportEntrys.Delete(_selectedSupportEntry)
            _addedSupportEntrys.Remove(_selectedSupportEntry)
            _supportEntrys.Remove(_selectedSupportEntry)
            OnPropertyChanged("SupportEntrys")
            SetSupportEntryChanged()
        End Sub
        Public Sub ClearSupportEntryChanges()
            ' Only the repository's ClearChanges is called; _hasChanges and the local entry lists
            ' keep their current state.
            _supportEntryUnitOfWork.SupportEntrys.ClearChanges()
        End Sub

        Public Sub SetSupportEntryEndDateToNow()
            If IsSupportEntrySelected Then
                ' Written through SelectedSupportEntryEndDate only when an entry is selected.
                SelectedSupportEntryEndDate = Date.Now
            End If
        End Sub

        Public Sub UpdateSelectedSupportEntryState()
            If IsSupportEntrySelected AndAlso _selectedSupportEntry.StateUID.HasValue Then
                ' Looks up the state whose Value equals StateUID and copies its short name, name
                ' and icon onto the entry for display; if no state matches, the old display fields
                ' stay.
                Dim state = _states.FirstOrDefault(Function(s) s.Value = _selectedSupportEntry.StateUID.Value)
                If Not IsNothing(state) Then
                    _selectedSupportEntry.StateShort = state.ShortName
                    _selectedSupportEntry.StateLong = state.Name
                    _selectedSupportEntry.StateImage = state.Icon
                End If
            ElseIf IsSupportEntrySelected Then
                ' With no StateUID the display shows STR_NOSTATE, an empty short name and no icon.
                _selectedSupportEntry.StateShort = String.Empty
                _selectedSupportEntry.StateLong = STR_NOSTATE
                _selectedSupportEntry.StateImage = Nothing
            End If
        End Sub

        Public Sub SetUpNewRecall()
            ' Prepares the recall dialog from the selected entry, so SelectedSupportEntry must be
            ' set. The due time starts at now, the level at Hoch and the text at the project
            ' template; the reminder offset and recall-from person are not reset here.
            RecallDue = Date.Now
            RecallWindowTitel = $"Rückrufbitte: {SelectedSupportEntry.Titel}"
            RecallSupportEntryTitel = $"Bitte {SelectedSupportEntry.CustomerContactPartnerName} zurückrufen"
            RecallSupportEntryText = _newEntryProjectRtfTemplate
            RecallNotificationLevel = NotificationLevel.Hoch
        End Sub
#End Region


#Region "Note"
        Public ReadOnly Property CanCreateNote As Boolean
            Get
                ' Notes can be created only for a selected entry that is not in
                ' _addedSupportEntrys and only when a create-note command is present.
                Return Not IsNothing(_selectedSupportEntry) AndAlso Not IsNothing(_createNoteCommand) AndAlso Not _addedSupportEntrys.Contains(_selectedSupportEntry)
            End Get
        End Property

        Public ReadOnly Property CanDeleteNote As Boolean
            Get
                ' Only the user who created a note may delete it.
                Return Not IsNothing(_selectedNote) AndAlso _selectedNote.CreatorUID = _userEmploymentUID
            End Get
        End Property

#End Region

#Region "Support"
        Public Sub SelectSupportEntryProject()
            Try
                IsBusy = True
                If IsUserEmploymentUIDSet AndAlso IsSupportEntrySelected Then
                    ' The project picker receives the current user's UID; a Nothing result leaves
                    ' the entry unchanged.
                    Dim project = _selectProjectCommand.SelectProject(_userEmploymentUID)
                    If Not IsNothing(project) Then
                        _selectedSupportEntry.ProjectUID = project.ProjectUID
                        _selectedSupportEntry.ProjectLong = project.Name
                        SetSupportEntryChanged()
                    End If
                End If
                ' Raised whether or not a project was picked, so the display always re-reads the
                ' project.
                OnPropertyChanged("SelectedSupportEntryProject")
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim selektieren des Projekts", ex, "SelectSupportEntryProject")
            Finally
                IsBusy = False
            End Try
        End Sub
        Public Sub SelectSupportEntryCustomer()
            Try
                IsBusy = True
                With _selectedSupportEntry
                    ' After a customer is picked, the contact partner is reset to
                    ' STR_NOCUSTOMERPARTNER with no UID, phone or email, because the previous
                    ' contact belonged to the old customer.
                    Dim selectedCustomerData = _selectCustomerCommand.SelectCustomer
                    If Not IsNothing(selectedCustomerData) Then
                        .CustomerUID = selectedCustomerData.CustomerUID
                        .CustomerName = selectedCustomerData.Name
                        .CustomerContactPartnerUID = Guid.Empty
                        .CustomerContactPartnerName = STR_NOCUSTOMERPARTNER
                        .CustomerContactPartnerPhone = Nothing
                        .CustomerContactPartnerEmail = Nothing


                        ' The change is registered inline, the same three steps
                        ' SetSupportEntryChanged performs.
                        _supportEntryUnitOfWork.SupportEntrys.MarkAsChanged(_selectedSupportEntry)
                        _hasChanges = True
                        OnPropertyChanged("HasChanges")
                    End If
                End With
                ' All customer and contact bindings, including the email validity and its color,
                ' are refreshed even when no customer was picked.
                OnPropertyChanged("SelectedSupportEntryCustomerName")
                OnPropertyChanged("IsSupportEntryCustomerSet")
                OnPropertyChanged("SelectedSupportEntryCustomerPartnerName")
                OnPropertyChanged("SelectedSupportEntryCustomerContactPhone")
                OnPropertyChanged("SelectedSupportEntryCustomerContactEmail")
                OnPropertyChanged("IsSelectedSupportEntryCustomerContactEmailValid")
                OnPropertyChanged("SelectedSupportEntryCustomerContactEmailValidateColor")
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim auswählen des Kunden", ex, "SelectSupportEntryCustomer")
            Finally
                IsBusy = False
            End Try
        End Sub

        Public Sub EditRTfText()
            Try
                IsBusy = True
                ' The editor receives the current RTF text, and its result is written back through
                ' SelectedSupportEntryRtfText so that property's change handling applies.
                SelectedSupportEntryRtfText = _editRTFCommand.EditRtfText(SelectedSupportEntry.RTFText)
            Catch ex As Exception
                _exceptionHandler.HandleException("Fehler beim bearbeiten des Textes", ex, "EditRTfText")
            Finally
                IsBusy = False
            End Try
        End Sub
#End Region

    End Class
End Namespace
