' Backs the task editor's sections for the repeat rule, tags, meeting links, history, version
' info, RTF templates and customer assignment, and builds a new TaskData from presets. Most
' actions need _task to be set first, and the repeat and version-info setters do nothing while
' their record is Nothing. Pickers reached through the command fields return a choice. That choice
' is written to _task and added to _context or _repository, so it persists only when those are
' saved later. Each edit then sets TaskHasUnsavedChanges. The customer methods rely on
' OnTaskChanged and the Task*Name properties for what the screen shows.
Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.CustomerManagement
Imports Models.Extensions
Imports Models.Meetings
Imports Models.TagsManagement
Imports Models.TaskManagement
Imports Models.Tasks
Imports ViewModels.CustomerManagement
Imports ViewModels.ExtensionMethods
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Services
Imports ViewModels.IO
Imports ViewModels.IO.Commands

Namespace TaskManagement
	Partial Public Class EditTaskViewModel
		Inherits ViewModelBase

#Region "Repetitions"

		''' <summary>
		''' All the Repeat* getters read through _repeat, so swapping the record raises a change for
		''' each of them, RepeatStart and RepeatEnd included.
		''' </summary>
		Public Property Repeat As Repeats
			Get
				Return _repeat
			End Get
			Private Set(value As Repeats)
				' Object.Equals compares by reference unless Repeats overrides it, so assigning
				' the same record again, or Nothing over Nothing, raises no notifications.
				If Not Object.Equals(_repeat, value) Then
					_repeat = value
					OnPropertyChanged()
					OnPropertyChanged(NameOf(RepeatIntervalType))
					OnPropertyChanged(NameOf(RepeatInterval))
					OnPropertyChanged(NameOf(RepeatMondays))
					OnPropertyChanged(NameOf(RepeatTuesdays))
					OnPropertyChanged(NameOf(RepeatWednesdays))
					OnPropertyChanged(NameOf(RepeatThursdays))
					OnPropertyChanged(NameOf(RepeatFridays))
					OnPropertyChanged(NameOf(RepeatSaturdays))
					OnPropertyChanged(NameOf(RepeatSundays))
					OnPropertyChanged(NameOf(RepeatXOfMonth))
					OnPropertyChanged(NameOf(RepeatStart))
					OnPropertyChanged(NameOf(RepeatEnd))
				End If
			End Set
		End Property

		''' <summary>
		''' True exactly when a repeat record is loaded, so it follows the Repeat setter rather than
		''' the task's RepeatUID.
		''' </summary>
		Public Property HasRepeat As Boolean
			Get
				Return _repeat IsNot Nothing
			End Get
			Set(value As Boolean)
				' Acts only when a task is loaded and the requested state differs. Turning repeat
				' off clears only the loaded record and leaves _task.RepeatUID in place, so
				' turning it on again finds the same record through SetRepeat's lookup branch.
				If _task IsNot Nothing AndAlso Not value = (_repeat IsNot Nothing) Then
					If value Then
						SetRepeat()
					Else
						Me.Repeat = Nothing
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' With a stored id, the record comes from the Entity Framework set, whose Find checks
		''' tracked entities before querying. If that throws, the error is reported and _repeat
		''' stays Nothing, so HasRepeat stays false. Without an id, a new record is created and its
		''' id is linked to the task.
		''' </summary>
		Private Sub SetRepeat()

			If _task.RepeatUID.HasValue Then

				Try
					Repeat = _context.RepeatsSet.Find(_task.RepeatUID)
				Catch ex As Exception
					_exceptionHandler?.HandleException("Fehler beim Setzen der Wiederholung", ex, "SetRepeat")
				End Try

			Else

				CreateRepeat()
				' Must follow CreateRepeat, which assigns _repeat through the Repeat setter.
				' MarkAsChanged then makes the repository save the task's new RepeatUID.
				_task.RepeatUID = _repeat.RepeatUID
				_repository.Tasks.MarkAsChanged(_task)

			End If

		End Sub

		''' <summary>
		''' With no record, each Repeat* getter returns a display default: weeks, 1, False, 0, or
		''' Date.Now. Each setter ignores input while _repeat is Nothing, so edits made before
		''' HasRepeat is on are dropped.
		''' </summary>
		Public Property RepeatIntervalType As RepeatIntervallTypen
			Get
				Return If(_repeat?.IntervalTyp, RepeatIntervallTypen.Wochen)
			End Get
			Set(value As RepeatIntervallTypen)
				If _repeat IsNot Nothing AndAlso Not _repeat.IntervalTyp = value Then
					_repeat.IntervalTyp = value
					' OnRepeatDataUpdated receives "RepeatIntervalType" through CallerMemberName,
					' so the notification names this property without passing a string.
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatInterval As Integer
			Get
				Return If(_repeat?.Intervall, 1)
			End Get
			Set(value As Integer)
				If _repeat IsNot Nothing AndAlso Not _repeat.Intervall = value Then
					_repeat.Intervall = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatMondays As Boolean
			Get
				Return If(_repeat?.Mo, False)
			End Get
			Set(value As Boolean)
				If _repeat IsNot Nothing AndAlso Not _repeat.Mo = value Then
					_repeat.Mo = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatTuesdays As Boolean
			Get
				Return If(_repeat?.Di, False)
			End Get
			Set(value As Boolean)
				If _repeat IsNot Nothing AndAlso Not _repeat.Di = value Then
					_repeat.Di = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatWednesdays As Boolean
			Get
				Return If(_repeat?.Mi, False)
			End Get
			Set(value As Boolean)
				If _repeat IsNot Nothing AndAlso Not _repeat.Mi = value Then
					_repeat.Mi = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatThursdays As Boolean
			Get
				Return If(_repeat?.[Do], False)
			End Get
			Set(value As Boolean)
				If _repeat IsNot Nothing AndAlso Not _repeat.[Do] = value Then
					_repeat.[Do] = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatFridays As Boolean
			Get
				Return If(_repeat?.Fr, False)
			End Get
			Set(value As Boolean)
				If _repeat IsNot Nothing AndAlso Not _repeat.Fr = value Then
					_repeat.Fr = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatSaturdays As Boolean
			Get
				Return If(_repeat?.Sa, False)
			End Get
			Set(value As Boolean)
				If _repeat IsNot Nothing AndAlso Not _repeat.Sa = value Then
					_repeat.Sa = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatSundays As Boolean
			Get
				Return If(_repeat?.So, False)
			End Get
			Set(value As Boolean)
				If _repeat IsNot Nothing AndAlso Not _repeat.So = value Then
					_repeat.So = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatXOfMonth As Integer
			Get
				Return If(_repeat?.xterTagDesMonats, 0)
			End Get
			Set(value As Integer)
				If _repeat IsNot Nothing AndAlso Not _repeat.xterTagDesMonats = value Then
					_repeat.xterTagDesMonats = value
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		''' <summary>
		''' Only the date part is stored and compared. If the stored start is that day at midnight,
		''' picking 14:30 on the same day counts as no change and raises nothing. The fallback
		''' Date.Now, by contrast, keeps its time.
		''' </summary>
		Public Property RepeatStart As Date
			Get
				Return If(_repeat?.Start, Date.Now)
			End Get
			Set(value As Date)
				If _repeat IsNot Nothing AndAlso Not _repeat.Start = value.Date Then
					_repeat.Start = value.Date
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		Public Property RepeatEnd As Date
			Get
				Return If(_repeat?.Ende, Date.Now)
			End Get
			Set(value As Date)
				If _repeat IsNot Nothing AndAlso Not _repeat.Ende = value.Date Then
					_repeat.Ende = value.Date
					OnRepeatDataUpdated()
				End If
			End Set
		End Property

		''' <summary>
		''' The defaults are a weekly repeat with interval 1 from today to tomorrow, with no weekday
		''' flags set. Assigning through Repeat fills _repeat and raises the dependent notifications
		''' before the record is handed to the context.
		''' </summary>
		Private Sub CreateRepeat()

			Me.Repeat = New Repeats() With {
				.Intervall = 1,
				.IntervalTyp = RepeatIntervallTypen.Wochen,
				.RepeatUID = Guid.NewGuid(),
				.Start = Date.Now.Date,
				.Ende = Date.Now.Date.AddDays(1)
			}

			' Adding to the set makes the context insert the record on its next save, alongside
			' the task's RepeatUID change.
			_context.RepeatsSet.Add(_repeat)

			TaskHasUnsavedChanges = True

		End Sub

		''' <summary>
		''' Shared tail of every Repeat* setter: notifies under the calling property's name, then
		''' marks the task dirty.
		''' </summary>
		Private Sub OnRepeatDataUpdated(<CallerMemberName> Optional propertyName As String = Nothing)

			OnPropertyChanged(propertyName)

			TaskHasUnsavedChanges = True

		End Sub

#End Region

#Region "Tags"

		Public Property Tags As ObservableCollection(Of TaskTagAssignment)
			Get
				Return _tags
			End Get
			Private Set(value As ObservableCollection(Of TaskTagAssignment))
				If Not Object.Equals(_tags, value) Then
					_tags = value
					OnPropertyChanged()
				End If
			End Set
		End Property

		''' <summary>
		''' AddTagsAsync runs synchronously and catches its own errors inside its guard. This
		''' handler sees only what escapes that, and it uses the localized message instead of the
		''' fixed one.
		''' </summary>
		Public Sub TryAddTags()

			Try
				AddTagsAsync()
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService?.ErrorAddingTags, ex, "TryAddTags")
			End Try

		End Sub

		Public Sub AddTagsAsync()

			' Needs a loaded task with a non-empty id and a tag picker, because the id goes into
			' every stored assignment row. Otherwise nothing happens.
			If _task IsNot Nothing AndAlso
				_task.TaskUID <> Guid.Empty AndAlso
				_tagsCommand IsNot Nothing Then

				Try

					' Raised before the picker opens and lowered in Finally, so the busy counter
					' returns to its earlier value even when the picker or the insert throws.
					BusyOperations += 1

					' The ids already assigned are handed to the picker. An empty array stands in
					' when the collection does not exist yet.
					Dim existing As IEnumerable(Of Guid) = _tags?.Select(Function(x) x.TagUID)
					If existing Is Nothing Then existing = {}

					Dim newTags As IEnumerable(Of TagData) = _tagsCommand.GetTags(existing)

					' A Nothing or empty pick changes nothing and leaves the unsaved flag alone.
					If newTags IsNot Nothing AndAlso newTags.Count > 0 Then
						AddTagsAsync(newTags)
						TaskHasUnsavedChanges = True
					End If

				Catch ex As Exception
					_exceptionHandler?.HandleException("Fehler beim Hinzufügen der Tags", ex, "AddTagsAsync")
				Finally
					BusyOperations -= 1
				End Try

			End If

		End Sub

		Private Sub AddTagsAsync(newTags As IEnumerable(Of TagData))

			' One assignment is built per picked tag, each with a fresh AssignmentUID. That id
			' also becomes the ZuordnungUID of the stored row, so the on-screen item and its row
			' share an id. For example, picking two tags adds two rows and two items.
			Dim taskTags As List(Of TaskTagAssignment) = newTags.Select(Function(x) New TaskTagAssignment() With {
																																.AssignmentUID = Guid.NewGuid(),
																																.TagColor = x.Color,
																																.TagName = x.Name,
																																.TagUID = x.TagUID
																																}).ToList

			If _tags Is Nothing Then Tags = New ObservableCollection(Of TaskTagAssignment)()

			For Each item In taskTags

				' The row is only added to the context; nothing is written until the context is
				' saved.
				_context.TaskTagsSet.Add(New Lorvator.DataModels.HumanResources.TaskTags() With {
											.TagUID = item.TagUID,
											.TaskUID = _task.TaskUID,
											.ZuordnungUID = item.AssignmentUID
											}
				)

				' _tags is created above when missing, since new items are appended to it
				' directly.
				_tags.Add(item)

			Next

		End Sub

#End Region

#Region "Meetings"

		Public Property MeetingLinks As ObservableCollection(Of MeetingLink)
			Get
				Return _meetingLinks
			End Get
			Set(value As ObservableCollection(Of MeetingLink))
				If Not Object.Equals(_meetingLinks, value) Then
					_meetingLinks = value
					OnPropertyChanged()
				End If
			End Set
		End Property

		Public Property SelectedMeetingLink As MeetingLink
			Get
				Return _selectedMeetingLink
			End Get
			Set(value As MeetingLink)
				' IsMeetingLinkSelected is derived from this field, so it is notified together
				' with the selection.
				If Not Object.Equals(_selectedMeetingLink, value) Then

					_selectedMeetingLink = value
					OnPropertyChanged()

					OnPropertyChanged(NameOf(IsMeetingLinkSelected))

				End If
			End Set
		End Property

		Public ReadOnly Property IsMeetingLinkSelected As Boolean
			Get
				Return _selectedMeetingLink IsNot Nothing
			End Get
		End Property

		Public Sub AddMeetingLink()

			' Needs a task and a meeting picker. A cancelled search (Nothing result) leaves
			' everything unchanged.
			If _task IsNot Nothing AndAlso
				_selectMeetingCommand IsNot Nothing Then

				Dim result As SearchMeetingResult = _selectMeetingCommand.SearchMeeting()

				If result IsNot Nothing Then

					' MeetingDay keeps only the date of the meeting's start time. TaskMeetingUID
					' is a fresh id for this link.
					Dim newLink As New MeetingLink() With {.MeetingDay = result.StartTime.Date,
														  .MeetingName = result.Name,
														  .MeetingUID = result.MeetingUID,
														  .TaskMeetingUID = Guid.NewGuid(),
														  .TaskUID = _task.TaskUID
														  }

					_repository.MeetingLinks.Add(newLink)

					' _meetingLinks is appended to without a check, so it must already exist when
					' this runs.
					_meetingLinks.Add(newLink)
					SelectedMeetingLink = newLink

					TaskHasUnsavedChanges = True

				End If

			End If

		End Sub

		Public Sub DeleteSelectedMeetingLink()

			' The selected link is deleted from the repository and removed from the list before
			' the selection moves. The selection then goes to the first remaining link, or Nothing
			' when the list is empty, which also updates IsMeetingLinkSelected.
			If _selectedMeetingLink IsNot Nothing Then

				_repository.MeetingLinks.Delete(_selectedMeetingLink)
				_meetingLinks.Remove(_selectedMeetingLink)

				SelectedMeetingLink = _meetingLinks.FirstOrDefault

				TaskHasUnsavedChanges = True

			End If

		End Sub

#End Region

#Region "History"

		Public Property HistoryEntries As IEnumerable(Of TaskHistoryEntry)
			Get
				Return _historyEntries
			End Get
			Private Set(value As IEnumerable(Of TaskHistoryEntry))
				If Not Object.Equals(_historyEntries, value) Then

					_historyEntries = value
					OnPropertyChanged()

				End If
			End Set
		End Property

#End Region

#Region "Versions Info"

		Public Property VersionInfoCategories As IEnumerable(Of Category)
			Get
				Return _versionInfoCategories
			End Get
			Set(value As IEnumerable(Of Category))

				If Not Object.Equals(_versionInfoCategories, value) Then

					' The category and unsaved flag are captured before the list changes. The old
					' category is then written back and the earlier flag restored, so replacing
					' the list leaves the choice and the dirty state as they were, even if that
					' write or a notification changed them.
					Dim beforeCategory As Guid = VersionInfoCategory
					Dim beforeUnsaved As Boolean = _taskHasUnsavedChanges

					_versionInfoCategories = value
					OnPropertyChanged()

					Me.VersionInfoCategory = beforeCategory

					TaskHasUnsavedChanges = beforeUnsaved

				End If

			End Set
		End Property

		Public Property VersionInfo As VersionInfo
			Get
				Return _versionInfo
			End Get
			Set(value As VersionInfo)
				' Every VersionInfo* getter reads through _versionInfo, hence the four extra
				' notifications when the record is swapped.
				If Not Object.Equals(_versionInfo, value) Then
					_versionInfo = value
					OnPropertyChanged()
					OnPropertyChanged(NameOf(VersionInfoCategory))
					OnPropertyChanged(NameOf(VersionInfoAvailableSinceVersion))
					OnPropertyChanged(NameOf(VersionInfoInternalInfo))
					OnPropertyChanged(NameOf(VersionInfoCustomerInfo))
				End If
			End Set
		End Property

		Public Property VersionInfoCategory As Guid
			Get
				' Guid.Empty stands for both "no version info" and "no category".
				Return If(_versionInfo?.CategoryUID, Guid.Empty)
			End Get
			Set(value As Guid)

				' The incoming Guid passes through GetNullableGuid before it is compared with the
				' stored nullable CategoryUID by IsDifferent, so the comparison uses the same form
				' that would be stored.
				Dim converted As Nullable(Of Guid) = GetNullableGuid(value)

				If _versionInfo IsNot Nothing AndAlso Me.IsDifferent(_versionInfo.CategoryUID, converted) Then
					_versionInfo.CategoryUID = converted
					OnVersionInfoChanged()
				End If

			End Set
		End Property

		Public Property VersionInfoAvailableSinceVersion As String
			Get
				Return _versionInfo?.AvailableSinceVersion
			End Get
			Set(value As String)

				' The value is passed through GetCuttedString with 50 before comparing, so the
				' check runs against the form that would be stored.
				value = GetCuttedString(value, 50)

				If _versionInfo IsNot Nothing AndAlso Not String.Equals(_versionInfo.AvailableSinceVersion, value) Then
					_versionInfo.AvailableSinceVersion = value
					OnVersionInfoChanged()
				End If

			End Set
		End Property

		Public Property VersionInfoInternalInfo As String
			Get
				Return _versionInfo?.InternalInformation
			End Get
			Set(value As String)

				If _versionInfo IsNot Nothing AndAlso Not String.Equals(_versionInfo.InternalInformation, value) Then
					_versionInfo.InternalInformation = value
					OnVersionInfoChanged()
				End If

			End Set
		End Property

		Public Property VersionInfoCustomerInfo As String
			Get
				Return _versionInfo?.CustomerInformation
			End Get
			Set(value As String)
				If _versionInfo IsNot Nothing AndAlso Not String.Equals(_versionInfo.CustomerInformation, value) Then

					_versionInfo.CustomerInformation = value
					OnVersionInfoChanged()

				End If
			End Set
		End Property

		''' <summary>
		''' The record is marked changed in the repository first, then the calling property is
		''' notified, then the task is flagged dirty.
		''' </summary>
		Private Sub OnVersionInfoChanged(<CallerMemberName> Optional propertyName As String = Nothing)

			_repository.VersionInfo.MarkAsChanged(_versionInfo)

			OnPropertyChanged(propertyName)

			TaskHasUnsavedChanges = True

		End Sub

#End Region

#Region "RTF Templates"

		Public Property RtfTemplates As IEnumerable(Of RtfTemplateFile)
			Get
				Return _rtfTemplates
			End Get
			Set(value As IEnumerable(Of RtfTemplateFile))
				If Not Object.Equals(_rtfTemplates, value) Then
					_rtfTemplates = value
					OnPropertyChanged()
				End If
			End Set
		End Property

		Public Property SelectedTemplate As RtfTemplateFile
			Get
				Return _selectedTemplate
			End Get
			Set(value As RtfTemplateFile)
				If Not Object.Equals(_selectedTemplate, value) Then
					_selectedTemplate = value
					OnPropertyChanged()
					OnPropertyChanged(NameOf(CanLoadSelectedTemplate))
				End If
			End Set
		End Property

		Public ReadOnly Property CanLoadSelectedTemplate As Boolean
			Get
				Return _selectedTemplate IsNot Nothing AndAlso
					_loadRtfCommand IsNot Nothing
			End Get
		End Property

		Public ReadOnly Property CanSaveTextAsTemplate As Boolean
			Get
				' An empty string still counts as text here; only Nothing blocks saving.
				Return TaskRTFText IsNot Nothing AndAlso
					_saveRtfCommand IsNot Nothing
			End Get
		End Property

		Public Sub LoadSelectedTemplate()

			' The file at the template's Path replaces TaskRTFText. A read error is reported with
			' a localized message, and the text is left as it was.
			If _selectedTemplate IsNot Nothing AndAlso
				_loadRtfCommand IsNot Nothing Then

				Try
					TaskRTFText = _loadRtfCommand.GetRtfFromFile(_selectedTemplate.Path)
				Catch ex As Exception
					_exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, "LoadSelectedTemplate")
				End Try

			End If

		End Sub

#End Region

#Region "Version Info Commands"

		Public Sub EditVersionInfoCustomers()

			' If there is no editor command, text is Nothing. A blank or Nothing result keeps the
			' old text. Any other result goes through the property setter, which records the
			' change and marks the task dirty, but only if _versionInfo exists.
			Dim text As String = _editRtfCommand?.EditRtfText(VersionInfoCustomerInfo)

			If Not String.IsNullOrWhiteSpace(text) Then
				VersionInfoCustomerInfo = text
			End If

		End Sub

		Public Sub EditVersionInfoInternal()

			Dim text As String = _editRtfCommand?.EditRtfText(VersionInfoInternalInfo)

			If Not String.IsNullOrWhiteSpace(text) Then
				VersionInfoInternalInfo = text
			End If

		End Sub

		Public Sub LoadVersionInfoCustomers()

			' Uses the parameterless file load, with the same whitespace rule as the edit
			' commands.
			Dim text As String = _loadRtfCommand?.GetRtfFromFile

			If Not String.IsNullOrWhiteSpace(text) Then
				VersionInfoCustomerInfo = text
			End If

		End Sub

		Public Sub LoadVersionInfoInternal()

			Dim text As String = _loadRtfCommand?.GetRtfFromFile

			If Not String.IsNullOrWhiteSpace(text) Then
				VersionInfoInternalInfo = text
			End If

		End Sub

		Public Sub SaveVersionInfoCustomers()

			' Saves the stored text directly, bypassing the property. Nothing is saved when no
			' version info is loaded.
			If _versionInfo IsNot Nothing Then
				_saveRtfCommand?.SaveRtfToFile(_versionInfo.CustomerInformation)
			End If

		End Sub

		Public Sub SaveVersionInfoInternal()

			If _versionInfo IsNot Nothing Then
				_saveRtfCommand?.SaveRtfToFile(_versionInfo.InternalInformation)
			End If

		End Sub

#End Region

#Region "Customer"

		Public Sub SetCustomer()

			' Choosing a new customer clears the contact person and the project, which belonged to
			' the previous customer. Their names show the localized "not assigned" text.
			If _task IsNot Nothing AndAlso _selectCustomerCommand IsNot Nothing Then

				Dim customer As Customer = _selectCustomerCommand.SelectCustomer()

				If customer IsNot Nothing Then

					_task.CustomerId = customer.CustomerUID
					_task.CustomerContactPersonId = Nothing
					_task.CustomerProjectId = Nothing
					TaskCustomerName = customer.Name
					TaskCustomerPartnerName = _localizationService?.NotAssigned
					TaskCustomerProjectName = _localizationService?.NotAssigned

					OnTaskChanged(NameOf(TaskHasCustomer))

				End If

			End If

		End Sub

		Public Sub SetCustomerPartner()

			Dim contact As Contact

			' A contact person can only be chosen within the task's current customer, whose id is
			' passed to the picker along with False.
			If _task Is Nothing OrElse Not _task.CustomerId.HasValue Then
				Exit Sub
			End If

			If _selectContactPersonCommand IsNot Nothing Then

				contact = _selectContactPersonCommand.GetContactPerson(_task.CustomerId, False)

				If contact IsNot Nothing Then

					_task.CustomerContactPersonId = contact.ContactUID
					TaskCustomerPartnerName = contact.Nickname

					OnTaskChanged(NameOf(SetCustomerPartner))

				End If

			End If

		End Sub

		Public Sub SetCustomerProject()

			' CustomerId.Value is read right after this check, so TaskHasCustomer must be false
			' whenever _task or its CustomerId is missing.
			If Not TaskHasCustomer Then
				Exit Sub
			End If

			' With no project picker or a cancelled pick, project is Nothing and the task stays
			' unchanged.
			Dim project As CustomerProject = _selectCustomerProjectCommand?.GetProject(_task.CustomerId.Value)

			If project IsNot Nothing Then

				_task.CustomerProjectId = project.ProjectUID
				TaskCustomerProjectName = project.Name

				OnTaskChanged(NameOf(SetCustomerProject))

			End If

		End Sub

		Public Property ShowCustomerInfoCommand As IShowCustomerInfoCommand
			Get
				Return _showCustomerInfoCommand
			End Get
			Set(value As IShowCustomerInfoCommand)
				If Not Object.Equals(_showCustomerInfoCommand, value) Then
					_showCustomerInfoCommand = value
				End If
			End Set
		End Property

		Public Sub ShowCustomerInfo()

			' Uses the same guard as SetCustomerProject before reading CustomerId.Value.
			If Not TaskHasCustomer Then Exit Sub

			_showCustomerInfoCommand?.ShowInfoPopup(_task.CustomerId.Value)

		End Sub

		Public Sub RemoveTaskCustomer()

			' Contact person and project depend on the customer, so all three ids and names are
			' cleared together.
			If _task IsNot Nothing Then

				_task.CustomerId = Nothing
				_task.CustomerContactPersonId = Nothing
				_task.CustomerProjectId = Nothing
				TaskCustomerName = _localizationService?.NotAssigned
				TaskCustomerPartnerName = _localizationService?.NotAssigned
				TaskCustomerProjectName = _localizationService?.NotAssigned

				OnTaskChanged(NameOf(RemoveTaskCustomer))

			End If

		End Sub

		Public Sub RemoveTaskCustomerPartner()

			' Leaves the customer and project untouched; only the contact person is cleared.
			If _task IsNot Nothing Then

				_task.CustomerContactPersonId = Nothing
				TaskCustomerPartnerName = _localizationService?.NotAssigned

				OnTaskChanged(NameOf(RemoveTaskCustomerPartner))

			End If

		End Sub

		Public Sub RemoveTaskCustomerProject()

			If _task IsNot Nothing Then

				_task.CustomerProjectId = Nothing
				TaskCustomerProjectName = _localizationService?.NotAssigned

				OnTaskChanged(NameOf(RemoveTaskCustomerProject))

			End If

		End Sub

#Region "Customer Find And Replace"

		Public Property CustomerQuickSearchOption As CustomerQuickSearchOptions

			Get
				Return _customerQuickSearchOption
			End Get

			Set(value As CustomerQuickSearchOptions)
				If _customerQuickSearchOption <> value Then

					_customerQuickSearchOption = value
					OnPropertyChanged()

				End If
			End Set

		End Property

		Public Property CustomerQuickSearchText As String

			Get
				Return _customerQuickSearchText
			End Get

			Set(value As String)
				If Not String.Equals(_customerQuickSearchText, value) Then
					_customerQuickSearchText = value
					OnPropertyChanged()
				End If
			End Set

		End Property


		''' <summary>
		''' Übernimmt Kunde und Ansprechpartner aus dem Suchergebnis in die Aufgabe.
		''' </summary>
		''' <param name="result">Als Resultat wird, das gefundene Objekt mitgegeben.</param>
		Private Sub UseResult(result As CustomerSearchResult)

			' The project is always cleared because it may belong to a different customer. When
			' the result has no reference partner, the partner name shows the fixed German "not
			' assigned" text, as does the project.
			If result IsNot Nothing Then

				_task.CustomerId = result.CustomerUID
				_task.CustomerContactPersonId = result.ReferencePartnerUID
				_task.CustomerProjectId = Nothing
				TaskCustomerName = result.CustomerName
				TaskCustomerPartnerName = If(result.ReferencePartnerUID Is Nothing,
								"Nicht zugewiesen", result.ReferencePartnerName)
				TaskCustomerProjectName = "Nicht zugewiesen"

				OnTaskChanged(NameOf(UseResult))

			End If

		End Sub

#End Region

#End Region


		''' <summary>
		''' Erstellt ein neues Task basierend auf den vorgegebenen Daten.
		''' </summary>
		Private Function GetTaskFromNewTaskData(defaultState As Nullable(Of Guid), presets As NewTaskData) As TaskData

			' The new task is filled field by field from presets. Nullable preset ids become
			' Guid.Empty for DepartmentUID and ParentUID, and other ids pass through
			' GetNullableGuid.
			Dim task As New TaskData

			With task

				.DepartmentUID = If(presets.DepartmentUID, Guid.Empty)
				.CustomerContactPersonId = GetNullableGuid(presets.CustomerReferencePartnerUID)
				.Kind = presets.Kind
				.AssistentUID = presets.AssistentUID
				.ObserverUID = presets.ObserverUID
				.TeamUID = GetNullableGuid(presets.TeamUID)
				.EditorUID = presets.EditorUID
				' A preset factory of Guid.Empty falls back to the first filter factory. If that
				' list is empty too, it becomes Guid.Empty, the default for Guid.
				.FactoryUID = If(presets.FactoryUID = Guid.Empty, _filterFactories.FirstOrDefault, presets.FactoryUID)

				.Reminder = presets.Reminder
				.CreatorUID = presets.CreatorEmploymentUID
				.CreationDay = Date.Now
				.EventUID = GetNullableGuid(presets.EventUID)
				.Day = presets.Deadline
				.Color = presets.Color

				.HTMLText = presets.HtmlText
				.Duration = presets.WorkedHours
				.DurationDays = presets.WorkedDays
				.Costs = presets.WorkedCosts

				.ContextUID = presets.ContextUID
				.CustomerId = GetNullableGuid(presets.CustomerUID)
				.CustomerProjectId = GetNullableGuid(presets.CustomerProjectUID)
				.Marker = presets.Marker
				.NotificationLevel = presets.NotificationLevel
				.ParentUID = If(presets.ParentTaskOrAnsweredFeedUID, Guid.Empty)
				.PlannedDuration = presets.PlannedHours
				.PlannedDurationDays = presets.PlannedDays
				.PlannedCosts = presets.PlannedCosts
				.PlannedEnd = presets.PlannedTo
				.PlannedStart = presets.PlannedFrom
				.Price = presets.Price
				.Priority = presets.Priority
				' This must be set before SetNewTaskNames, which reads ProjectUID to look up the
				' folder name.
				.ProjectUID = GetProject(presets.ProjectUID, presets.Kind)
				.RTFText = presets.RtfText
				.SprintUID = GetNullableGuid(presets.SprintUID)
				.RootUID = GetNullableGuid(presets.RootTaskUID)
				.Stars = presets.Stars

				' A preset task id is reused so the caller can know the new task's id in advance.
				' Guid.Empty means a fresh id is generated.
				.TaskUID = If(presets.TaskOrFeedUID = Guid.Empty, Guid.NewGuid, presets.TaskOrFeedUID)
				.Text = presets.Text
				' The ticket id is built from the creator's short name and the current time, so
				' two tasks created by the same person in the same second get the same id.
				.TicketId = GetNewTaskTicketId(presets.CreatorEmploymentUID)
				.Name = presets.Name
				.TypeUID = GetNullableGuid(presets.TypeUID)
				.StateUID = defaultState
				' Falls back to Nicht_anzeigen when the presets give no MyDay value.
				.ShowInMyDay = If(presets?.MyDay, TaskInMyDayAnzeigen.Nicht_anzeigen)

			End With

			' Runs last because it reads ProjectUID, CreatorUID and EditorUID, which are set
			' above.
			SetNewTaskNames(task)

			Return task

		End Function
		''' <summary>
		''' The preset's folder when it stands, else the user's first folder in the order the folder
		''' lists show (prefix, id, suffix, name), else none.
		''' </summary>
		Private Function GetProject(projectUID As Guid, kind As TaskArten) As Guid
			' A preset folder that the repository no longer finds falls through to the user's
			' folders. If the user has none, FirstOrDefault yields Guid.Empty.
			If projectUID <> Guid.Empty AndAlso _repository.TaskFolders.GetItem(projectUID) IsNot Nothing Then Return projectUID
			Return _repository.TaskFolders.GetEmploymentFolders(_employmentUID).OrderBy(Function(x) x.IdPrefix).ThenBy(Function(x) x.Id).ThenBy(Function(x) x.IdSuffix).ThenBy(Function(x) x.Name).Select(Function(x) x.ProjectUID).FirstOrDefault
		End Function

		''' <summary>
		''' The creator's short name and the creation time, e.g. "MM-241215-083012".
		''' </summary>
		Private Function GetNewTaskTicketId(creatorEmploymentUID As Guid) As String
			Dim shortName = _context.ADR_BeschäftigungenSet.Where(Function(x) x.BeschäftigungUID = creatorEmploymentUID).Select(Function(x) x.ADR.Kürzel).FirstOrDefault
			' Null or empty parts are dropped before joining. Without a short name the result is
			' just the time part, with no leading dash.
			Return String.Join("-", {shortName, Date.Now.ToString("yyMMdd-HHmmss")}.Where(Function(x) Not String.IsNullOrEmpty(x)))
		End Function

		''' <summary>
		''' The names the task shows for its folder, creator and editor, read from their ids.
		''' </summary>
		Private Sub SetNewTaskNames(task As TaskData)
			' Each call runs its own query, and an employment with no match gives Nothing.
			Dim nickname = Function(uid As Guid) _context.ADR_BeschäftigungenSet.Where(Function(x) x.BeschäftigungUID = uid).Select(Function(x) x.ADR.Rufname).FirstOrDefault
			' An empty folder id, or a folder that no longer exists, leaves ProjectName as
			' Nothing.
			task.ProjectName = If(task.ProjectUID = Guid.Empty, Nothing, _repository.TaskFolders.GetItem(task.ProjectUID)?.Name)
			task.CreatorName = nickname(task.CreatorUID)
			' EditorUID is optional, so the editor's name is looked up only when an editor is set.
			task.EditorName = If(task.EditorUID.HasValue, nickname(task.EditorUID.Value), Nothing)
		End Sub


	End Class

End Namespace
