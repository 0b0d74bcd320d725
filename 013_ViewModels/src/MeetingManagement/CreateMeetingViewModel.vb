' Backs a screen for creating one meeting. It builds a new Meeting entity and exposes its fields,
' its participants and its alternative dates as bindable properties, writing every edit straight
' into the objects it holds. Those objects are registered with an IMeetingsUnitOfWork when
' created, marked as changed when edited, and committed together by SaveAsync. InitializeAsync
' must run first: it loads the category, group and state lookups, creates the meeting, adds the
' employee from the constructor as the first participant and initializes the RTF template child.
' Customer, address, project and participant pickers arrive as optional commands, and each feature
' stays inert while its command is Nothing.
Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.CustomerManagement
Imports Models.Employees
Imports Models.MeetingManagement
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.CustomerManagement
Imports ViewModels.Employees.Command
Imports ViewModels.IO
Imports ViewModels.IO.Commands
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Services
Imports ParticipantType = Models.MeetingManagement.ParticipantType

Namespace MeetingManagement
	''' <summary>
	''' Relies on OnPropertyChanged, IsBusy and HasChanges from ViewModelBase. State lives in three
	''' fields, _meeting, _selectedParticipant and _selectedAlternative. The wrapper properties
	''' below read from and write into whichever object those fields hold, so replacing a field
	''' switches all of its wrappers at once.
	''' </summary>
	Public Class CreateMeetingViewModel
		Inherits ViewModelBase

		''' <summary>
		''' Created once in the constructor from the four RTF commands, and only initialized at the
		''' end of InitializeAsync, after the meeting exists.
		''' </summary>
		Private _rtfTemplateViewModel As RtfTemplateViewModel

		Public ReadOnly Property RtfTemplateViewModel As RtfTemplateViewModel
			Get
				Return _rtfTemplateViewModel
			End Get
		End Property

		''' <summary>
		''' The only required dependency. Every Add, Delete and MarkAsChanged for meetings,
		''' participants and alternatives goes through it, and SaveAsync commits through one
		''' SaveChanges call.
		''' </summary>
		Private _repository As IMeetingsUnitOfWork
		''' <summary>
		''' Employment id of the user creating the meeting. SetNewMeeting stores it as CreatorUID,
		''' and AddCreatorAsParticipant looks the employee up by it.
		''' </summary>
		Private _employmentUID As Guid
		''' <summary>
		''' May be Nothing. Most text lookups use ?. and then yield Nothing, which leaves error
		''' messages and "None" entries without text.
		''' </summary>
		Private _localizationService As IViewModelStringsService
		Private _exceptionHandler As IExceptionHandler
		''' <summary>
		''' Only Repository is checked for Nothing; a missing one throws ArgumentNullException.
		''' Every other argument is stored as it comes, so a missing command switches its feature
		''' off through a Can property or an early Return. No meeting exists after construction, so
		''' until InitializeAsync has run, IsMeetingSelected is False and the meeting setters ignore
		''' input.
		''' </summary>
		Public Sub New(
		               ByVal Repository As IMeetingsUnitOfWork,
		               ByVal employmentUID As Guid,
		               Optional ByVal LocalizationService As IViewModelStringsService = Nothing,
		               Optional ByVal ExceptionHandler As IExceptionHandler = Nothing,
		               Optional EnumNamesService As IEnumNamesService = Nothing,
		               Optional SelectCustomerCommand As ISelectCustomerCommand = Nothing,
		               Optional SelectCustomerAddressCommand As ISelectCustomerAddressCommand = Nothing,
		               Optional SelectCustomerProjectCommand As ISelectCustomerProjectCommand = Nothing,
		               Optional ByVal SelectEmploymentCommand As ISelectEmploymentCommand = Nothing,
		               Optional ByVal CreateExternalParticipantCommand As ICreateExternalMeetingParticipantCommand = Nothing,
		               Optional SelectCustomerContactPersonCommand As ISelectCustomerContactPersonCommand = Nothing,
		               Optional GetRtfTemplatesCommand As IGetRtfTemplatesCommand = Nothing,
		               Optional SaveRtfTemplateCommand As ISaveRtfToFileCommand = Nothing,
		               Optional LoadRtfTemplateCommand As ILoadRtfFromFileCommand = Nothing,
		               Optional EditRtfCommand As IEditRtfTextCommand = Nothing
		              )
			If Repository Is Nothing Then
				Throw New ArgumentNullException("Repository")
			End If
			_repository = Repository

			_localizationService = LocalizationService
			_exceptionHandler = ExceptionHandler
			_employmentUID = employmentUID
			_selectCustomerCommand = SelectCustomerCommand
			_selectCustomerAddressCommand = SelectCustomerAddressCommand
			_selectCustomerProjectCommand = SelectCustomerProjectCommand
			_selectEmploymentCommand = SelectEmploymentCommand
			_createExternalMeetingParticipantCommand = CreateExternalParticipantCommand
			_selectCustomerContactPartnerCommand = SelectCustomerContactPersonCommand

			' The child receives the exception handler and localization service exactly as passed,
			' Nothing included.
			_rtfTemplateViewModel = New RtfTemplateViewModel(ExceptionHandler, LocalizationService, GetRtfTemplatesCommand, SaveRtfTemplateCommand, LoadRtfTemplateCommand, EditRtfCommand)

			' The enum lookups are built here, synchronously, while the repository-backed lookups
			' wait for LoadSettings.
			LoadEnums(EnumNamesService)
		End Sub

		''' <summary>
		''' For each enum, CreateList gets two lambdas. One asks EnumNamesService for the display
		''' name and yields Nothing when no service was passed; the other converts the item's Value
		''' to Integer.
		''' </summary>
		Private Sub LoadEnums(ByVal EnumNamesService As IEnumNamesService)
			_locations = NameValuePair(Of TerminLocations).CreateList(Function(x) EnumNamesService?.GetName(x), Function(x) CInt(x.Value))
			_participationStates = NameValuePair(Of TerminTeilnahmeStatus).CreateList(Function(x) EnumNamesService?.GetName(x), Function(x) CInt(x.Value))
			_participationTyps = NameValuePair(Of TeilnehmerTypen).CreateList(Function(x) EnumNamesService?.GetName(x), Function(x) CInt(x.Value))
			_alternativeStates = NameValuePair(Of TerminAlternativenStatus).CreateList(Function(x) EnumNamesService?.GetName(x), Function(x) CInt(x.Value))
		End Sub

		''' <summary>
		''' Not stored on Meeting. The Meeting setter recomputes it from the dates, and the
		''' MoreDayMeeting setter moves MeetingEnd whenever it flips.
		''' </summary>
		Private _moreDayMeeting As Boolean

		''' <summary>
		''' Re-dates the end to the start's calendar day while keeping the end's clock time, then
		''' adds one day when switching on. Example: with a start of Monday 09:00 and an end of
		''' Monday 10:00, switching on gives an end of Tuesday 10:00, and switching off again gives
		''' Monday 10:00. Because the end is always rebuilt from the start's date, an end several
		''' days later collapses to exactly one day after the start.
		''' </summary>
		Public Property MoreDayMeeting As Boolean
			Get
				Return _moreDayMeeting
			End Get
			Set(ByVal value As Boolean)
				If Not _moreDayMeeting.Equals(value) Then
					_moreDayMeeting = value
					If value = False AndAlso IsMeetingSelected Then
						' Switching multi-day off puts the end on the start day, keeping its time.
						MeetingEnd = New Date(MeetingStart.Year, MeetingStart.Month, MeetingStart.Day, MeetingEnd.Hour, MeetingEnd.Minute, MeetingEnd.Second)
					Else
						' Also reached when no meeting is selected. In that case MeetingStart
						' returns Date.Now, and the MeetingEnd setter ignores the write because
						' _meeting is Nothing.
						MeetingEnd = New Date(MeetingStart.Year, MeetingStart.Month, MeetingStart.Day, MeetingEnd.Hour, MeetingEnd.Minute, MeetingEnd.Second).AddDays(1)
					End If
					OnPropertyChanged(NameOf(MoreDayMeeting))
				End If
			End Set
		End Property


		Private _meeting As Meeting
		''' <summary>
		''' Replacing the meeting raises notifications for the meeting-bound properties and the Can
		''' flags, so bound controls re-read them from the new object.
		''' </summary>
		Public Property Meeting As Meeting
			Get
				Return _meeting
			End Get
			Set(ByVal value As Meeting)
				If Not Object.Equals(_meeting, value) Then
					_meeting = value
					OnPropertyChanged(NameOf(Meeting))
					OnPropertyChanged(NameOf(Meeting))
					OnPropertyChanged(NameOf(IsMeetingSelected))
					OnPropertyChanged(NameOf(MeetingTitel))
					OnPropertyChanged(NameOf(MeetingText))
					OnPropertyChanged(NameOf(MeetingCategory))
					OnPropertyChanged(NameOf(MeetingGroup))
					OnPropertyChanged(NameOf(MeetingIsOpen))
					OnPropertyChanged(NameOf(ShowDateEditing))
					OnPropertyChanged(NameOf(MeetingStart))
					OnPropertyChanged(NameOf(MeetingEnd))
					OnPropertyChanged(NameOf(CanSelectCustomer))
					OnPropertyChanged(NameOf(CanSelectCustomerAddress))
					OnPropertyChanged(NameOf(CanSelectCustomerProject))
					' Written to the field rather than through MoreDayMeeting, so loading a
					' meeting never triggers the end-date adjustment. It is True when begin and
					' end fall on different calendar days, so 23:00 to 01:00 the next morning
					' counts as multi-day. A Nothing meeting gives False.
					_moreDayMeeting = value IsNot Nothing AndAlso value.Begin.Date <> value.End.Date
					OnPropertyChanged(NameOf(MoreDayMeeting))
				End If
			End Set
		End Property
		''' <summary>
		''' Gate for most meeting setters and Can properties. It is False until InitializeAsync has
		''' created a meeting.
		''' </summary>
		Public ReadOnly Property IsMeetingSelected As Boolean
			Get
				Return Not (_meeting Is Nothing)
			End Get
		End Property

		''' <summary>
		''' The meeting text setters share one pattern: without a meeting they do nothing, and they
		''' raise a notification only when the stored value actually differs.
		''' </summary>
		Public Property MeetingTitel As String
			Get
				Return _meeting?.Title
			End Get
			Set(ByVal value As String)
				If Not IsMeetingSelected Then Exit Property
				If Not Object.Equals(_meeting.Title, value) Then
					_meeting.Title = value
					OnPropertyChanged(NameOf(MeetingTitel))
				End If
			End Set
		End Property
		Public Property MeetingText As String
			Get
				Return _meeting?.Text
			End Get
			Set(ByVal value As String)
				If Not IsMeetingSelected Then Exit Property
				If Not Object.Equals(_meeting.Text, value) Then
					_meeting.Text = value
					OnPropertyChanged(NameOf(MeetingText))
				End If
			End Set
		End Property
		''' <summary>
		''' A Nothing CategoryUID reads as Guid.Empty, which matches the "None" entry that
		''' GetMeetingCategorys puts first. Choosing that entry stores Guid.Empty itself; only
		''' MeetingState turns Guid.Empty into Nothing.
		''' </summary>
		Public Property MeetingCategory As Guid
			Get
				If Not IsMeetingSelected Then Return Guid.Empty
				Return _meeting.CategoryUID.GetValueOrDefault()
			End Get
			Set(ByVal value As Guid)
				If Not IsMeetingSelected Then Exit Property
				If Not Object.Equals(_meeting.CategoryUID, value) Then
					_meeting.CategoryUID = value
					OnPropertyChanged(NameOf(MeetingCategory))
				End If
			End Set
		End Property
		''' <summary>
		''' Handles GroupUID the same way MeetingCategory handles CategoryUID, including Guid.Empty
		''' for the leading "None" entry.
		''' </summary>
		Public Property MeetingGroup As Guid
			Get
				If Not IsMeetingSelected Then Return Guid.Empty
				Return _meeting.GroupUID.GetValueOrDefault()
			End Get
			Set(ByVal value As Guid)
				If Not IsMeetingSelected Then Exit Property
				If Not Object.Equals(_meeting.GroupUID, value) Then
					_meeting.GroupUID = value
					OnPropertyChanged(NameOf(MeetingGroup))
				End If
			End Set
		End Property
		Public Property MeetingState As Guid
			Get
				If Not IsMeetingSelected Then Return Guid.Empty
				Return _meeting.StateUID.GetValueOrDefault()
			End Get
			Set(ByVal value As Guid)
				If Not IsMeetingSelected Then Exit Property
				If Not Object.Equals(_meeting.StateUID, value) Then
					' Guid.Empty is the "None" entry that GetMeetingStates appends, so choosing it
					' clears StateUID to Nothing instead of storing an empty id.
					_meeting.StateUID = If(value <> Guid.Empty, value, Nothing)
					OnPropertyChanged(NameOf(MeetingState))
				End If
			End Set
		End Property

		''' <summary>
		''' Reads False when there is no meeting. ShowDateEditing is its negation, so the setter
		''' notifies both and the date editors hide when the meeting is marked open.
		''' </summary>
		Public Property MeetingIsOpen As Boolean
			Get
				Return If(_meeting?.IsOpen, False)
			End Get
			Set(ByVal value As Boolean)
				If _meeting IsNot Nothing AndAlso _meeting.IsOpen <> value Then
					_meeting.IsOpen = value
					OnPropertyChanged(NameOf(ShowDateEditing))
					OnPropertyChanged(NameOf(MeetingIsOpen))
				End If
			End Set
		End Property

		Public ReadOnly Property ShowDateEditing As Boolean
			Get
				Return Not MeetingIsOpen
			End Get
		End Property
		''' <summary>
		''' Reads Date.Now when no meeting exists, so date pickers have a value before
		''' InitializeAsync.
		''' </summary>
		Public Property MeetingStart As Date
			Get
				Return If(_meeting?.Begin, Date.Now)
			End Get
			Set(ByVal value As Date)
				If _meeting IsNot Nothing AndAlso Not _meeting.Begin = value Then
					_meeting.Begin = value
					' The end moves onto the new start day in two cases. First, when the end's
					' date at midnight lies before the new start: moving the start from Monday to
					' Wednesday 09:00 turns an end of Monday 10:00 into Wednesday 10:00. This test
					' is also true for any start after midnight on the end's own day; the rebuilt
					' end then keeps its date and only loses its seconds. Second, for a single-day
					' meeting whose end is on a later day: moving the start back to Monday 09:00
					' pulls an end of Wednesday 10:00 to Monday 10:00. A multi-day meeting keeps
					' its later end day.
					If (_meeting.End.Date < value) OrElse (Not _moreDayMeeting AndAlso _meeting.End.Date <> value.Date AndAlso _meeting.End.Date > value) Then
						_meeting.End = New Date(value.Year, value.Month, value.Day, Meeting.End.Hour, Meeting.End.Minute, 0)
					End If
					OnPropertyChanged(NameOf(MeetingStart))
					OnPropertyChanged(NameOf(MeetingEnd))
				End If
			End Set
		End Property
		''' <summary>
		''' Stores the value as given and does not recompute MoreDayMeeting. That flag changes only
		''' through its own setter or when Meeting is replaced.
		''' </summary>
		Public Property MeetingEnd As Date
			Get
				Return If(_meeting?.End, Date.Now)
			End Get
			Set(ByVal value As Date)
				If _meeting IsNot Nothing AndAlso Not _meeting.End.Equals(value) Then
					_meeting.End = value
					OnPropertyChanged(NameOf(MeetingEnd))
				End If
			End Set
		End Property
		''' <summary>
		''' These three display texts fall back to a localized placeholder when there is no meeting
		''' or the stored name is blank. The Remove methods set names to empty strings, which
		''' reaches this fallback. With no localization service the result is Nothing.
		''' </summary>
		Public ReadOnly Property MeetingCustomerName As String
			Get
				If Not String.IsNullOrWhiteSpace(_meeting?.CustomerName) Then
					Return _meeting?.CustomerName
				End If
				Return _localizationService?.NoCustomerAssigned
			End Get
		End Property
		Public ReadOnly Property MeetingCustomerAddress As String
			Get
				If Not String.IsNullOrWhiteSpace(_meeting?.CustomerAddressName) Then
					Return _meeting?.CustomerAddressName
				Else
					Return _localizationService?.NotAssigned
				End If
			End Get
		End Property
		Public ReadOnly Property MeetingCustomerProject As String
			Get
				If Not String.IsNullOrWhiteSpace(_meeting?.CustomerProjectName) Then
					Return _meeting?.CustomerProjectName
				Else
					Return _localizationService?.NoCustomerProjectAssigned
				End If
			End Get
		End Property
		''' <summary>
		''' SetAddressDataFromCustomerAddressAsync also writes through these address setters, so
		''' copied address data raises the same notifications as typed input.
		''' </summary>
		Public Property MeetingStreet As String
			Get
				Return _meeting?.Street
			End Get
			Set(ByVal value As String)
				If IsMeetingSelected AndAlso Not Object.Equals(_meeting.Street, value) Then
					_meeting.Street = value
					OnPropertyChanged(NameOf(MeetingStreet))
				End If
			End Set
		End Property
		Public Property MeetingPostCode As String
			Get
				Return _meeting?.PostCode
			End Get
			Set(ByVal value As String)
				If IsMeetingSelected AndAlso Not Object.Equals(_meeting.PostCode, value) Then
					_meeting.PostCode = value
					OnPropertyChanged(NameOf(MeetingPostCode))
				End If
			End Set
		End Property
		Public Property MeetingCity As String
			Get
				Return _meeting?.City
			End Get
			Set(ByVal value As String)
				If IsMeetingSelected AndAlso Not Object.Equals(_meeting.City, value) Then
					_meeting.City = value
					OnPropertyChanged(NameOf(MeetingCity))
				End If
			End Set
		End Property
		Public Property MeetingRoom As String
			Get
				Return _meeting?.Room
			End Get
			Set(ByVal value As String)
				If IsMeetingSelected AndAlso Not Object.Equals(_meeting.Room, value) Then
					_meeting.Room = value
					OnPropertyChanged(NameOf(MeetingRoom))
				End If
			End Set
		End Property
		''' <summary>
		''' OnSite is the value shown when no meeting exists.
		''' </summary>
		Public Property MeetingLocation As TerminLocations
			Get
				If Not IsMeetingSelected Then Return TerminLocations.OnSite
				Return _meeting.Location
			End Get
			Set(ByVal value As TerminLocations)
				If IsMeetingSelected AndAlso Not _meeting.Location.Equals(value) Then
					_meeting.Location = value
					OnPropertyChanged(NameOf(MeetingLocation))
				End If
			End Set
		End Property


#Region "Participants"

		''' <summary>
		''' Display list of the meeting's participants. The add methods put new entries here and
		''' register participants with _repository.Participants; RemoveSelectedParticipant deletes
		''' from both.
		''' </summary>
		Private _participants As New ObservableCollection(Of Participant)
		Public Property Participants As ObservableCollection(Of Participant)
			Get
				Return _participants
			End Get
			Private Set(ByVal value As ObservableCollection(Of Participant))
				If Not Object.Equals(_participants, value) Then
					_participants = value
					OnPropertyChanged(NameOf(Participants))
				End If
			End Set
		End Property

		Private _selectedParticipant As Participant
		''' <summary>
		''' Every participant editor reads from _selectedParticipant, so a new selection notifies
		''' all of them.
		''' </summary>
		Public Property SelectedParticipant As Participant
			Get
				Return _selectedParticipant
			End Get
			Set(ByVal value As Participant)
				If Not Object.Equals(_selectedParticipant, value) Then
					_selectedParticipant = value
					OnPropertyChanged(NameOf(SelectedParticipant))
					OnPropertyChanged(NameOf(ParticipantFunction))
					OnPropertyChanged(NameOf(ParticipantName))
					OnPropertyChanged(NameOf(ParticipantParticipationType))
					OnPropertyChanged(NameOf(ParticipantSortId))
					OnPropertyChanged(NameOf(ParticipantState))
					OnPropertyChanged(NameOf(IsParticipantSelected))
				End If
			End Set
		End Property

		''' <summary>
		''' Participant editors route through OnParticipantChanged, so each accepted edit also marks
		''' the participant as changed in the repository. With no selection they read defaults and
		''' ignore writes.
		''' </summary>
		Public Property ParticipantFunction As String
			Get
				Return _selectedParticipant?.Function
			End Get
			Set(ByVal value As String)
				If _selectedParticipant IsNot Nothing AndAlso Not String.Equals(_selectedParticipant.Function, value) Then
					_selectedParticipant.Function = value
					OnParticipantChanged(NameOf(ParticipantFunction))
				End If
			End Set
		End Property

		''' <summary>
		''' Read-only. The name is copied from the employee, contact or external record when the
		''' participant is added.
		''' </summary>
		Public ReadOnly Property ParticipantName As String
			Get
				Return _selectedParticipant?.TypeItemName
			End Get
		End Property

		Public Property ParticipantParticipationType As TeilnehmerTypen
			Get
				Return If(_selectedParticipant Is Nothing, TeilnehmerTypen.NotSet, _selectedParticipant.ParticipationType)
			End Get
			Set(ByVal value As TeilnehmerTypen)
				If _selectedParticipant IsNot Nothing AndAlso Not _selectedParticipant.ParticipationType.Equals(value) Then
					_selectedParticipant.ParticipationType = value
					OnParticipantChanged(NameOf(ParticipantParticipationType))
				End If
			End Set
		End Property
		Public Property ParticipantSortId As Integer
			Get
				Return If(_selectedParticipant Is Nothing, 0, _selectedParticipant.SortId)
			End Get
			Set(ByVal value As Integer)
				If _selectedParticipant IsNot Nothing AndAlso Not _selectedParticipant.SortId.Equals(value) Then
					_selectedParticipant.SortId = value
					OnParticipantChanged(NameOf(ParticipantSortId))
				End If
			End Set
		End Property
		Public Property ParticipantState As TerminTeilnahmeStatus
			Get
				Return If(_selectedParticipant Is Nothing, TerminTeilnahmeStatus.NotSet, _selectedParticipant.State)
			End Get
			Set(ByVal value As TerminTeilnahmeStatus)
				If _selectedParticipant IsNot Nothing AndAlso Not _selectedParticipant.State.Equals(value) Then
					_selectedParticipant.State = value
					OnParticipantChanged(NameOf(ParticipantState))
				End If
			End Set
		End Property

		Public ReadOnly Property IsParticipantSelected As Boolean
			Get
				Return _selectedParticipant IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' CallerMemberName supplies the calling property's name when none is passed. Unlike
		''' OnAlternativeChanged, it leaves HasChanges untouched and raises no event.
		''' </summary>
		Private Sub OnParticipantChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
			_repository.Participants.MarkAsChanged(_selectedParticipant)
			OnPropertyChanged(propertyName)
		End Sub

#End Region

#Region "Alternativen"

		''' <summary>
		''' Proposed alternative dates for the meeting. Entries are added to and deleted from
		''' _repository.Alternatives alongside this collection.
		''' </summary>
		Private _meetingAlternatives As New ObservableCollection(Of MeetingAlternative)
		Public Property MeetingAlternatives As ObservableCollection(Of MeetingAlternative)
			Get
				Return _meetingAlternatives
			End Get
			Set(ByVal value As ObservableCollection(Of MeetingAlternative))
				If Not Object.Equals(_meetingAlternatives, value) Then
					_meetingAlternatives = value
					OnPropertyChanged(NameOf(MeetingAlternatives))
				End If
			End Set
		End Property

		Private _selectedAlternative As MeetingAlternative
		''' <summary>
		''' Every alternative editor reads from _selectedAlternative, so a new selection notifies
		''' all of them.
		''' </summary>
		Public Property SelectedAlternative As MeetingAlternative
			Get
				Return _selectedAlternative
			End Get
			Set(ByVal value As MeetingAlternative)
				If Not Object.Equals(_selectedAlternative, value) Then
					_selectedAlternative = value
					OnPropertyChanged(NameOf(SelectedAlternative))
					OnPropertyChanged(NameOf(IsAlternativeSelected))
					OnPropertyChanged(NameOf(SelectedAlternativeDate))
					OnPropertyChanged(NameOf(SelectedAlternativeNote))
					OnPropertyChanged(NameOf(AlternativeTime))
					OnPropertyChanged(NameOf(AlternativeEndTime))
					OnPropertyChanged(NameOf(SelectedAlternativeEndDate))
					OnPropertyChanged(NameOf(SelectedAlternativeState))
				End If
			End Set
		End Property

		Public ReadOnly Property IsAlternativeSelected As Boolean
			Get
				Return _selectedAlternative IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' Writes the full date and time as given. AlternativeTime reads the same Day value and
		''' changes only its clock part.
		''' </summary>
		Public Property SelectedAlternativeDate As Date
			Get
				Return If(IsAlternativeSelected, _selectedAlternative.Day, Date.Now)
			End Get
			Set(ByVal value As Date)
				If IsAlternativeSelected AndAlso Not _selectedAlternative.Day.Equals(value) Then
					_selectedAlternative.Day = value
					OnAlternativeChanged(NameOf(SelectedAlternativeDate))
				End If
			End Set
		End Property
		Public Property AlternativeTime As Date
			Get
				Return If(IsAlternativeSelected, _selectedAlternative.Day, Date.Now)
			End Get
			Set(ByVal value As Date)
				' Keeps Day's calendar date, takes hour and minute from the picker and zeroes the
				' seconds. For example, a Day of Monday 09:30:15 with a picked time of 14:45
				' becomes Monday 14:45:00.
				_selectedAlternative.Day = New Date(_selectedAlternative.Day.Year, _selectedAlternative.Day.Month, _selectedAlternative.Day.Day, value.Hour, value.Minute, 0)
				OnAlternativeChanged(NameOf(SelectedAlternativeDate))
			End Set
		End Property
		''' <summary>
		''' Same split as the start pair: this property writes EndDate whole, while
		''' AlternativeEndTime replaces only its hour and minute.
		''' </summary>
		Public Property SelectedAlternativeEndDate As Date
			Get
				Return If(IsAlternativeSelected, _selectedAlternative.EndDate, Date.Now)
			End Get
			Set(ByVal value As Date)
				If IsAlternativeSelected AndAlso Not _selectedAlternative.EndDate.Equals(value) Then
					_selectedAlternative.EndDate = value
					OnAlternativeChanged(NameOf(SelectedAlternativeEndDate))
				End If
			End Set
		End Property
		Public Property AlternativeEndTime() As Date
			Get
				Return If(IsAlternativeSelected, _selectedAlternative.EndDate, Date.Now)
			End Get
			Set(ByVal value As Date)
				' Keeps EndDate's calendar date and takes hour and minute from the picker, with
				' seconds set to zero.
				_selectedAlternative.EndDate = New Date(_selectedAlternative.EndDate.Year, _selectedAlternative.EndDate.Month, _selectedAlternative.EndDate.Day, value.Hour, value.Minute, 0)
				OnAlternativeChanged(NameOf(SelectedAlternativeDate))
			End Set
		End Property
		Public Property SelectedAlternativeNote As String
			Get
				Return _selectedAlternative?.Note
			End Get
			Set(ByVal value As String)
				If IsAlternativeSelected AndAlso Not Object.Equals(_selectedAlternative.Note, value) Then
					_selectedAlternative.Note = value
					OnAlternativeChanged(NameOf(SelectedAlternativeNote))
				End If
			End Set
		End Property
		Public Property SelectedAlternativeState As TerminAlternativenStatus
			Get
				Return If(IsAlternativeSelected, _selectedAlternative.State, TerminAlternativenStatus.NotSet)
			End Get
			Set(ByVal value As TerminAlternativenStatus)
				If IsAlternativeSelected AndAlso Not _selectedAlternative.State.Equals(value) Then
					_selectedAlternative.State = value
					OnAlternativeChanged(NameOf(SelectedAlternativeState))
				End If
			End Set
		End Property

		''' <summary>
		''' Raised after every accepted alternative edit, with this view model as sender.
		''' </summary>
		Public Event AlternativeChanged(ByVal sender As Object)
		''' <summary>
		''' Does nothing when no alternative is selected. The order is: mark as changed, notify, set
		''' HasChanges, raise AlternativeChanged. Event handlers therefore already see HasChanges as
		''' True.
		''' </summary>
		Private Sub OnAlternativeChanged(<CallerMemberName> Optional propertyName As String = Nothing)
			If IsAlternativeSelected Then
				_repository.Alternatives.MarkAsChanged(_selectedAlternative)
				OnPropertyChanged(propertyName)
				HasChanges = True
				RaiseEvent AlternativeChanged(Me)
			End If
		End Sub
		Public Sub AddMeetingAlternative(Optional ByVal alternativeDate As Date = Nothing)
			Try
				' An omitted date arrives as the Date default, Date.MinValue, so passing that
				' exact value explicitly also means "no date".
				If alternativeDate = Nothing Then
					' The default is one day after the last alternative in list order, or today
					' when the list is empty, then set to the meeting's start time. For example, a
					' last alternative of Tuesday 09:00 and a meeting starting at 14:30 give
					' Wednesday 14:30:00.
					alternativeDate = If(_meetingAlternatives.Count > 0, _meetingAlternatives.Last.Day.AddDays(1), Date.Today)
					alternativeDate = New Date(alternativeDate.Year, alternativeDate.Month, alternativeDate.Day, MeetingStart.Hour, MeetingStart.Minute, MeetingStart.Second)
				End If
				' Each new alternative runs two hours from its start and belongs to the current
				' meeting. Without a meeting, reading _meeting.MeetingUID throws, and the Catch
				' hands that to the exception handler.
				Dim newAlternative As MeetingAlternative = New MeetingAlternative() With {.AlternativeUID = Guid.NewGuid(), .Day = alternativeDate, .MeetingUID = _meeting.MeetingUID, .EndDate = alternativeDate.AddHours(2), .State = TerminAlternativenStatus.NotSet}
				_repository.Alternatives.Add(newAlternative)
				_meetingAlternatives.Add(newAlternative)
				' Selecting the new alternative after both adds shows it in the editors at once.
				SelectedAlternative = newAlternative
				HasChanges = True
				OnPropertyChanged(NameOf(MeetingAlternatives))
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService?.ErrorExecuteCommand, ex, NameOf(AddMeetingAlternative))
			End Try
		End Sub
		''' <summary>
		''' Returns quietly when nothing is selected. After deleting from the repository and the
		''' list, it selects the first remaining alternative, or Nothing when the list is now empty.
		''' </summary>
		Public Sub DeleteMeetingAlternative()
			Try
				If IsAlternativeSelected = False Then
					Return
				End If
				_repository.Alternatives.Delete(_selectedAlternative)
				_meetingAlternatives.Remove(_selectedAlternative)
				SelectedAlternative = _meetingAlternatives.FirstOrDefault
				HasChanges = True
				OnPropertyChanged(NameOf(MeetingAlternatives))
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService?.ErrorExecuteCommand, ex, NameOf(DeleteMeetingAlternative))
			End Try
		End Sub
#End Region

#Region "Lookup"

		''' <summary>
		''' LoadSettings replaces the Guid lookups as whole lists, which is why it raises
		''' notifications for these properties. They are empty until then.
		''' </summary>
		Private _meetingCategorys As New List(Of NameValuePair(Of Guid))
		Public ReadOnly Property MeetingCategorys As IReadOnlyCollection(Of NameValuePair(Of Guid))
			Get
				Return _meetingCategorys
			End Get
		End Property
		Private _meetingGroups As New List(Of NameValuePair(Of Guid))
		Public ReadOnly Property MeetingGroups As IReadOnlyCollection(Of NameValuePair(Of Guid))
			Get
				Return _meetingGroups
			End Get
		End Property

		Private _meetingStates As New List(Of NameValuePair(Of Guid))
		Public ReadOnly Property MeetingStates As IReadOnlyCollection(Of NameValuePair(Of Guid))
			Get
				Return _meetingStates
			End Get
		End Property

		''' <summary>
		''' Filled in the constructor by LoadEnums.
		''' </summary>
		Private _locations As New List(Of NameValuePair(Of TerminLocations))
		Public ReadOnly Property Locations As IReadOnlyCollection(Of NameValuePair(Of TerminLocations))
			Get
				Return _locations
			End Get
		End Property

		Private _participationTyps As New List(Of NameValuePair(Of TeilnehmerTypen))
		Public ReadOnly Property ParticipationTyps As IReadOnlyCollection(Of NameValuePair(Of TeilnehmerTypen))
			Get
				Return _participationTyps
			End Get
		End Property

		Private _participationStates As New List(Of NameValuePair(Of TerminTeilnahmeStatus))
		Public ReadOnly Property ParticipationStates As IReadOnlyCollection(Of NameValuePair(Of TerminTeilnahmeStatus))
			Get
				Return _participationStates
			End Get
		End Property

		Private _alternativeStates As New List(Of NameValuePair(Of TerminAlternativenStatus))
		Public ReadOnly Property AlternativeStates As IReadOnlyCollection(Of NameValuePair(Of TerminAlternativenStatus))
			Get
				Return _alternativeStates
			End Get
		End Property

		''' <summary>
		''' Fetches meeting-type categories and maps each to a pair carrying its color, name and
		''' CategoryUID. A "None" pair with Guid.Empty is inserted at the top. LoadSettings calls
		''' this on a background task.
		''' </summary>
		Private Function GetMeetingCategorys() As IEnumerable(Of NameValuePair(Of Guid))
			Dim categories As IEnumerable(Of Category) = _repository.Categories.GetCategories(KategorieTypen.Meeting, False)
			Dim result As List(Of NameValuePair(Of Guid)) = categories.Select(Function(x As Category) New NameValuePair(Of Guid) With {
																		 .Color = x.Color,
																		 .Name = x.Name,
																		 .Value = x.CategoryUID
																 }).ToList()

			result.Insert(0, New NameValuePair(Of Guid) With {.Name = _localizationService?.None, .Value = Guid.Empty})
			Return result
		End Function

		''' <summary>
		''' Same shape as GetMeetingCategorys, for meeting-type groups, with the "None" pair first.
		''' </summary>
		Private Function GetMeetingGroups() As IEnumerable(Of NameValuePair(Of Guid))
			Dim groups As IEnumerable(Of Group) = _repository.Groups.GetGroups(GruppeTypen.Meeting, False)
			Dim result As List(Of NameValuePair(Of Guid)) = groups.Select(Function(x As Group) New NameValuePair(Of Guid) With {
																		 .Color = x.Color,
																		 .Name = x.Name,
																		 .Value = x.GroupUID
																 }).ToList()

			result.Insert(0, New NameValuePair(Of Guid) With {.Name = _localizationService?.None, .Value = Guid.Empty})
			Return result
		End Function

		''' <summary>
		''' States also carry their icon, and the "None" pair is appended last instead of inserted
		''' first. MeetingState maps that pair back to a Nothing StateUID.
		''' </summary>
		Private Function GetMeetingStates() As IEnumerable(Of NameValuePair(Of Guid))
			Dim states As IEnumerable(Of State) = _repository.States.GetStates(StatuswerteTypen.Meeting, False)
			Dim result As List(Of NameValuePair(Of Guid)) = states.Select(Function(x As State) New NameValuePair(Of Guid) With {
																		 .Color = x.Color,
																		 .Image = x.Icon,
																		 .Name = x.Name,
																		 .Value = x.StateUID
																 }).ToList()

			result.Add(New NameValuePair(Of Guid) With {.Name = _localizationService?.None, .Value = Guid.Empty})
			Return result
		End Function
#End Region

		''' <summary>
		''' Begin is today at the current hour with minutes and seconds at zero, and End is one hour
		''' later. Called at 14:37, it gives 14:00 to 15:00. Called at 23:37, it gives 23:00 to
		''' 00:00 the next day, which the Meeting setter then flags as multi-day.
		''' </summary>
		Private Sub SetNewMeeting()
			Dim meet As New Meeting With {
					.MeetingUID = Guid.NewGuid,
					.Title = "Neues Meeting",
					.CreatedAt = Date.Now,
					.CreatorUID = _employmentUID,
					.IsOpen = False}
			meet.Begin = New Date(Date.Today.Year, Date.Today.Month, Date.Today.Day, Date.Now.Hour, 0, 0)
			meet.End = meet.Begin.AddHours(1)
			meet.Type = TerminArten.Meeting
			' Assigned through the property so every meeting-bound notification fires, then
			' registered with the repository as a new meeting.
			Me.Meeting = meet
			_repository.Meetings.Add(_meeting)
		End Sub

		''' <summary>
		''' The order matters: lookups first, then the meeting, since AddCreatorAsParticipant reads
		''' _meeting.MeetingUID, and the RTF child last. LoadSettings and AddCreatorAsParticipant
		''' catch their own exceptions, so a failed lookup load still lets the meeting be created.
		''' </summary>
		Public Async Function InitializeAsync() As Task
			Await LoadSettings()
			SetNewMeeting()
			Await AddCreatorAsParticipant()
			Await _rtfTemplateViewModel?.InitializeAsync()
		End Function

		''' <summary>
		''' The three repository queries run together on a thread-pool task. After the Await, the
		''' lists are assigned and notified on the context the Await captured. On failure the lists
		''' keep their previous contents and the error goes to the exception handler; IsBusy is
		''' reset in every case.
		''' </summary>
		Private Async Function LoadSettings() As Task
			Try
				IsBusy = True
				Dim loadData = Await Task.Factory.StartNew(Function()
					Dim categorys = GetMeetingCategorys()
					Dim groups = GetMeetingGroups()
					Dim states = GetMeetingStates()
					Return Tuple.Create(categorys, groups, states)
				End Function)
				_meetingCategorys = loadData.Item1.ToList()
				_meetingGroups = loadData.Item2.ToList()
				_meetingStates = loadData.Item3.ToList()
				OnPropertyChanged(NameOf(MeetingCategorys))
				OnPropertyChanged(NameOf(MeetingGroups))
				OnPropertyChanged(NameOf(MeetingStates))
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService?.ErrorLoadingSettings, ex, NameOf(LoadSettings))
			Finally
				IsBusy = False
			End Try
		End Function

		Private Async Function AddCreatorAsParticipant() As Task
			Try
				IsBusy = True
				' The employment lookup also runs on a background task. If no employment matches
				' _employmentUID, no creator participant is added, and Exit Function inside the
				' Try still runs the Finally.
				Dim creator As Employment = Await Task.Factory.StartNew(Function() _repository.Employments.GetEmployments({_employmentUID}).FirstOrDefault())
				If creator Is Nothing Then Exit Function
				' The creator gets ParticipationType Ersteller and state Participant, while its
				' SortId keeps the type's default.
				Dim part As New Participant() With {
						  .DepartmentColor = creator.DepartmentColor,
						  .DepartmentName = creator.DepartmentShortname,
						  .TypeItemFoto = creator.EmployeeFoto,
						  .MeetingUID = _meeting.MeetingUID,
						  .ParticipantUID = Guid.NewGuid,
						  .Type = ParticipantType.User,
						  .TypeItemName = creator.EmployeeName,
						  .TypeItemUID = creator.EmploymentUID,
						  .FactoryColor = creator.BusinessColor,
						  .FactoryName = creator.BusinessName,
						  .State = TerminTeilnahmeStatus.Participant,
						  .ParticipationType = TeilnehmerTypen.Ersteller
				  }
				_repository.Participants.Add(part)
				_participants.Add(part)
				' Selecting the creator fills the participant editors right after initialization.
				SelectedParticipant = part
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService?.ErrorAddingParticipant, ex, NameOf(AddCreatorAsParticipant))
			Finally
				IsBusy = False
			End Try
		End Function



		''' <summary>
		''' Without a meeting, the StateUID access throws and the handler reports it. A Nothing
		''' StateUID compared with Guid.Empty gives Nothing, which If treats as False, so only an
		''' explicit empty id is cleared. SaveChanges runs on a background task, and HasChanges is
		''' reset only when it returns without an exception.
		''' </summary>
		Public Async Function SaveAsync() As Task
			Try
				IsBusy = True
				If _meeting.StateUID = Guid.Empty Then
					_meeting.StateUID = Nothing
				End If
				Await Task.Factory.StartNew(Sub()
					_repository.SaveChanges()
				End Sub)
				HasChanges = False
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex, NameOf(SaveAsync))
			Finally
				IsBusy = False
			End Try
		End Function


#Region "Apartment"
		''' <summary>
		''' Injected pickers for customer, customer address and customer project. Each may be
		''' Nothing, which makes its Can property False.
		''' </summary>
		Private _selectCustomerCommand As ISelectCustomerCommand
		Private _selectCustomerAddressCommand As ISelectCustomerAddressCommand
		Private _selectCustomerProjectCommand As ISelectCustomerProjectCommand
		Public ReadOnly Property CanSelectCustomer As Boolean
			Get
				Return IsMeetingSelected AndAlso _selectCustomerCommand IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' A Nothing result leaves the meeting unchanged. A picked customer sets name and id, and
		''' the address and project Can properties are notified too, because they depend on
		''' CustomerUID.
		''' </summary>
		Public Sub SelectCustomer()
			If CanSelectCustomer Then
				Dim selectedCustomer = _selectCustomerCommand.SelectCustomer()
				If selectedCustomer IsNot Nothing Then
					_meeting.CustomerName = selectedCustomer.Name
					_meeting.CustomerUID = selectedCustomer.CustomerUID
					OnPropertyChanged(NameOf(MeetingCustomerName))
					OnPropertyChanged(NameOf(CanSelectCustomerAddress))
					OnPropertyChanged(NameOf(CanSelectCustomerProject))
					HasChanges = True
				End If
			End If
		End Sub

		''' <summary>
		''' Clears customer, address and project together: ids become Nothing and names become empty
		''' strings, so the address and project pickers become unavailable. Street, post code and
		''' city copied earlier stay on the meeting.
		''' </summary>
		Public Sub RemoveCustomer()
			If IsMeetingSelected Then
				_meeting.CustomerUID = Nothing
				_meeting.CustomerName = String.Empty
				_meeting.CustomerAddressUID = Nothing
				_meeting.CustomerAddressName = String.Empty
				_meeting.CustomerProjectUID = Nothing
				_meeting.CustomerProjectName = String.Empty
				OnPropertyChanged(NameOf(MeetingCustomerName))
				OnPropertyChanged(NameOf(CanSelectCustomerAddress))
				OnPropertyChanged(NameOf(CanSelectCustomerProject))
				HasChanges = True
			End If
		End Sub

		''' <summary>
		''' An address can only be chosen for an assigned customer, because the picker is called
		''' with CustomerUID.Value.
		''' </summary>
		Public ReadOnly Property CanSelectCustomerAddress As Boolean
			Get
				Return IsMeetingSelected AndAlso _meeting.CustomerUID.HasValue AndAlso _selectCustomerAddressCommand IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' The address id is stored before SetAddressDataFromCustomerAddressAsync is awaited. That
		''' method checks CanSetAddressDataFromCustomer, which needs this id, and then copies
		''' street, post code and city from the stored address. A Nothing pick changes nothing.
		''' </summary>
		Public Async Function SelectCustomerAddress() As Task
			If CanSelectCustomerAddress Then
				Dim address As Kundenbetriebe = _selectCustomerAddressCommand.GetCustomerAddress(_meeting.CustomerUID.Value)
				If address IsNot Nothing Then
					_meeting.CustomerAddressUID = address.BetriebUID
					_meeting.CustomerAddressName = address.Bezeichnung
					Await SetAddressDataFromCustomerAddressAsync()

					OnPropertyChanged(NameOf(MeetingCustomerAddress))
					OnPropertyChanged(NameOf(CanSelectCustomerAddress))
					OnPropertyChanged(NameOf(CanSetAddressDataFromCustomer))
					HasChanges = True
				End If
			End If
		End Function


		''' <summary>
		''' Drops only the link to the customer address; the street, post code and city already
		''' copied stay in place.
		''' </summary>
		Public Sub RemoveCustomerAddress()
			If IsMeetingSelected Then
				_meeting.CustomerAddressName = String.Empty
				_meeting.CustomerAddressUID = Nothing
				OnPropertyChanged(NameOf(MeetingCustomerAddress))
				OnPropertyChanged(NameOf(CanSelectCustomerAddress))
				OnPropertyChanged(NameOf(CanSetAddressDataFromCustomer))
				HasChanges = True
			End If
		End Sub

		Public ReadOnly Property CanSetAddressDataFromCustomer As Boolean
			Get
				Return IsMeetingSelected AndAlso _meeting.CustomerAddressUID IsNot Nothing
			End Get
		End Property
		''' <summary>
		''' Loads the address by id on a background task and writes it through the street, post code
		''' and city properties, so each change is notified. HasChanges is set even when no address
		''' is found. Errors go to the exception handler, and the Finally resets IsBusy.
		''' </summary>
		Public Async Function SetAddressDataFromCustomerAddressAsync() As Task
			If CanSetAddressDataFromCustomer Then
				Try
					IsBusy = True
					Dim address As CustomerAddress = Await Task.Factory.StartNew(Function() _repository.CustomerAddresses.GetAddress(_meeting.CustomerAddressUID.Value))
					If address IsNot Nothing Then
						MeetingStreet = address.Street
						MeetingPostCode = address.PostCode
						MeetingCity = address.City
					End If
					HasChanges = True
				Catch ex As Exception
					_exceptionHandler?.HandleException(_localizationService?.ErrorExecuteCommand, ex, NameOf(SetAddressDataFromCustomerAddressAsync))
				Finally
					IsBusy = False
				End Try
			End If

		End Function

		''' <summary>
		''' As with the address picker, a project needs an assigned customer, because GetProject is
		''' called with CustomerUID.Value.
		''' </summary>
		Public ReadOnly Property CanSelectCustomerProject As Boolean
			Get
				Return IsMeetingSelected AndAlso _meeting.CustomerUID.HasValue AndAlso _selectCustomerProjectCommand IsNot Nothing
			End Get
		End Property

		''' <summary>
		''' Stores the picked project's id and name; a Nothing result changes nothing.
		''' </summary>
		Public Sub SelectCustomerProject()
			If CanSelectCustomerProject Then
				Dim project As CustomerProject = _selectCustomerProjectCommand.GetProject(_meeting.CustomerUID.Value)
				If project IsNot Nothing Then
					_meeting.CustomerProjectUID = project.ProjectUID
					_meeting.CustomerProjectName = project.Name
					OnPropertyChanged(NameOf(MeetingCustomerProject))
					HasChanges = True
				End If
			End If
		End Sub
		''' <summary>
		''' Clears only the project link and name, so MeetingCustomerProject falls back to its
		''' placeholder.
		''' </summary>
		Public Sub RemoveCustomerProject()
			If IsMeetingSelected Then
				_meeting.CustomerProjectName = String.Empty
				_meeting.CustomerProjectUID = Nothing
				OnPropertyChanged(NameOf(MeetingCustomerProject))
				HasChanges = True
			End If
		End Sub
#End Region

#Region "Participant"

		Private _selectEmploymentCommand As ISelectEmploymentCommand
		''' <summary>
		''' Fügt den markierten Mitarbeiter als Teilnehmer hinzu
		''' </summary>
		Public Sub AddParticipants()
			' Without an employment picker this does nothing.
			If _selectEmploymentCommand Is Nothing Then
				Return
			End If
			Try
				IsBusy = True
				' The TypeItemUIDs of the current participants are passed to the picker, falling
				' back to an empty array when the collection is Nothing.
				Dim ids As List(Of Guid) = If(_participants?.Select(Function(x) x.TypeItemUID), New Guid() {}).ToList()
				Dim employments As IEnumerable(Of Employment) = _selectEmploymentCommand.GetEmployments(ids, True, Nothing, Nothing)
				' An empty or Nothing result returns early, and the Finally still resets IsBusy.
				If employments Is Nothing OrElse employments.Count = 0 Then
					Exit Sub
				End If
				' Each picked employment becomes a user participant with state Participant;
				' ParticipationType and SortId keep their defaults.
				Dim newParticipants As List(Of Participant) = employments.Select(Function(x) New Participant() With {
						  .DepartmentColor = x.DepartmentColor,
						  .DepartmentName = x.DepartmentShortname,
						  .TypeItemFoto = x.EmployeeFoto,
						  .MeetingUID = _meeting.MeetingUID,
						  .ParticipantUID = Guid.NewGuid,
						  .Type = ParticipantType.User,
						  .TypeItemName = x.EmployeeName,
						  .TypeItemUID = x.EmploymentUID,
						  .FactoryColor = x.BusinessColor,
						  .FactoryName = x.BusinessName,
						  .State = TerminTeilnahmeStatus.Participant
				  }).ToList()
				For Each newParticipant As Participant In newParticipants
					_repository.Participants.Add(newParticipant)
					_participants.Add(newParticipant)
				Next
				' Selection moves to the first participant of the whole list, not to the first one
				' just added.
				SelectedParticipant = _participants.FirstOrDefault
				OnPropertyChanged(NameOf(Participants))
				HasChanges = True
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService?.ErrorAddingParticipant, ex, NameOf(AddParticipants))
			Finally
				IsBusy = False
			End Try

		End Sub

		Private _createExternalMeetingParticipantCommand As ICreateExternalMeetingParticipantCommand
		Public Sub AddExternalParticipant()
			Try
				' Needs both a meeting and the external participant command.
				If _meeting Is Nothing OrElse _createExternalMeetingParticipantCommand Is Nothing Then
					Return
				End If
				IsBusy = True
				' Two objects are built. The ForeignParticipant goes to the repository, while a
				' separate Participant under the same id only feeds the visible list.
				Dim externalParticipant As Lorvator.DataModels.HumanResources.TerminFremdteilnehmer = _createExternalMeetingParticipantCommand.CreateParticipant()
				If externalParticipant IsNot Nothing Then
					' The ForeignParticipant keeps the external record's id when GetNullableGuid
					' returns one, and gets a new Guid otherwise. Status and Typ are converted to
					' the enums by their numeric values.
					Dim newForeignParticipant As ForeignParticipant = New ForeignParticipant() With {
					.CustomerId = externalParticipant.KdNr,
					.Email = externalParticipant.Email,
					.FirstName = externalParticipant.Vorname,
					.Function = externalParticipant.Funktion,
					.LastName = externalParticipant.Nachname,
					.MeetingUID = _meeting.MeetingUID,
					.Note = externalParticipant.Notiz,
					.ParticipantUID = If(GetNullableGuid(externalParticipant.FremdteilnehmerUID), Guid.NewGuid),
					.State = CType(externalParticipant.Status, TerminTeilnahmeStatus),
					.TelefoneBusiness = externalParticipant.TelefonGeschäftlich,
					.TelefoneMobile = externalParticipant.TelefonMobil,
					.TelefonePrivate = externalParticipant.TelefonPrivat,
					.Type = CType(externalParticipant.Typ, TeilnehmerTypen)
				}
					_repository.Participants.Add(newForeignParticipant)
					' This list entry shares the ForeignParticipant's id, takes its name from the
					' last name only, and is selected so the editors show it.
					Dim newParticipant = New Participant() With {
					.Function = externalParticipant.Funktion,
					.MeetingUID = _meeting.MeetingUID,
					.ParticipantUID = newForeignParticipant.ParticipantUID,
					.State = CType(externalParticipant.Status, TerminTeilnahmeStatus),
					.Type = ParticipantType.Fremdeteilnehmer,
					.TypeItemName = externalParticipant.Nachname
				}
					_participants.Add(newParticipant)
					SelectedParticipant = newParticipant
					OnPropertyChanged(NameOf(Participants))
				End If
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService.ErrorAddingParticipant, ex, NameOf(AddExternalParticipant))
			Finally
				IsBusy = False
			End Try

		End Sub
		Private _selectCustomerContactPartnerCommand As ISelectCustomerContactPersonCommand
		Public Sub AddContactPersonParticipant()
			Try
				' Needs a meeting, the contact picker and an assigned customer, since contacts are
				' fetched for CustomerUID.Value.
				If _meeting Is Nothing OrElse _selectCustomerContactPartnerCommand Is Nothing Then
					Return
				End If
				If Not _meeting.CustomerUID.HasValue Then
					Return
				End If
				Dim contacts As IList(Of Contact) = _selectCustomerContactPartnerCommand.GetContactPersons(_meeting.CustomerUID.Value, True)
				If contacts Is Nothing OrElse contacts.Count <= 0 Then Return
				' New contacts are numbered after the highest existing SortId. With existing
				' SortIds 1 and 4, two picked contacts get 5 and 6; with no participants,
				' numbering starts at 1.
				Dim sortId As Integer = If(_participants IsNot Nothing AndAlso _participants.Count <> 0, _participants.Max(Function(x) x.SortId) + 1, 1)
				For Each contactPerson As Contact In contacts
					' Each contact becomes a Contact-type participant with state Participant,
					' named by its Nickname. Its short name joins the GetCuttedString results for
					' first and last name.
					Dim newParticipant As Participant = New Participant() With {
					.MeetingUID = _meeting.MeetingUID,
					.ParticipantUID = Guid.NewGuid,
					.SortId = sortId,
					.State = TerminTeilnahmeStatus.Participant,
					.Type = ParticipantType.Contact,
					.TypeItemName = contactPerson.Nickname,
					.TypeItemShortName = $"{GetCuttedString(contactPerson.Firstname, 1)}{GetCuttedString(contactPerson.Lastname, 1)}",
					.TypeItemUID = contactPerson.ContactUID
				}
					_repository.Participants.Add(newParticipant)
					_participants.Add(newParticipant)
					sortId += 1
				Next
				' Selects the last contact added, since the loop appends in order and a non-empty
				' list was checked above.
				SelectedParticipant = _participants.Last
				OnPropertyChanged(NameOf(Participants))
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService.ErrorAddingParticipant, ex, NameOf(AddContactPersonParticipant))
			End Try

		End Sub
		Public Sub RemoveSelectedParticipant()
			Try
				' Without a selection this returns at once.
				If _selectedParticipant Is Nothing Then
					Return
				End If
				Dim removedParticipant As Participant = _selectedParticipant
				_repository.Participants.Delete(removedParticipant)
				_participants.Remove(removedParticipant)
				' The check is True unless something reacting to the Remove has already changed
				' SelectedParticipant. Only when it holds does the selection move to the first
				' remaining participant, or to Nothing when none remain.
				If Object.Equals(_selectedParticipant, removedParticipant) Then
					SelectedParticipant = _participants.FirstOrDefault
					OnPropertyChanged(NameOf(Participants))
				End If
			Catch ex As Exception
				_exceptionHandler?.HandleException(_localizationService.ErrorExecuteCommand, ex, NameOf(RemoveSelectedParticipant))
			End Try


		End Sub

#End Region


	End Class
End Namespace
