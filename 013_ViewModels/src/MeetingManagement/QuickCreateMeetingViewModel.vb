' Builds a single new meeting for quick entry and saves it with its participants through the
' meetings unit of work. InitializeAsync loads states, businesses, departments and meeting
' templates, then the RTF templates, and finally creates a meeting from the stored preset and
' assigns it to Meeting. From then on, _meeting is the shared state: the wrapper properties read
' and write its fields, and the Select and Remove methods fill it through optional picker
' commands. _participants is a separate collection that is filled when the meeting is created and
' edited by the participant methods. A meeting can also be copied from a selected template.
' SaveNewMeeting stages the meeting and its participants, then saves any copied template data.
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices
Imports Models.Assignment
Imports Models.Common
Imports Models.MeetingManagement
Imports ViewModels.Common
Imports ViewModels.Common.Commands
Imports ViewModels.Employees.Command
Imports ViewModels.CustomerManagement
Imports ViewModels.MeetingManagement.Commands
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports Enums = HumanResourcesEnums

Namespace MeetingManagement
    Partial Public Class QuickCreateMeetingViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Used for every lookup, for resolving customer addresses and for the final save; it is
        ''' the only constructor dependency that is required.
        ''' </summary>
        Private _repository As IMeetingsUnitOfWork
        ''' <summary>
        ''' Calls on these two services always go through ?., so without them errors are not
        ''' reported and every localized text becomes Nothing.
        ''' </summary>
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService
        ''' <summary>
        ''' Employment of the current user; it is always added as a participant of a preset-based
        ''' meeting and marks who receives the Verantwortlich role.
        ''' </summary>
        Private _userEmploymentId As Guid
        Private _RTfTemplates As RtfTemplateViewModel

        Public Sub New(repository As IMeetingsUnitOfWork,
                       userEmploymentId As Guid,
                       preset As QuickMeetingPreset,
                       viewmodelsFactory As ISolrotroViewModelsFactory,
                       Optional exceptionHandler As IExceptionHandler = Nothing,
                       Optional localizationService As IViewModelStringsService = Nothing,
                       Optional getNameCommand As IGetObjectNameCommand = Nothing,
                       Optional selectEmploymentCommand As ISelectEmploymentCommand = Nothing,
                       Optional selectCustomerCommand As ISelectCustomerCommand = Nothing,
                       Optional selectCustomerAddressCommand As ISelectCustomerAddressCommand = Nothing,
                       Optional selectCategoryGroupCommand As ISelectCategoryGroupCommand = Nothing,
                       Optional enumNamesService As IEnumNamesService = Nothing,
                       Optional selectSprintCommand As ISelectSprintCommand = Nothing,
                       Optional selectCustomerProjectCommand As ISelectCustomerProjectCommand = Nothing,
                       Optional copyMeetingDataCommand As ICopyMeetingDataCommand = Nothing)
            ' Only the repository is passed through ArgumentNull; every other optional argument
            ' may be Nothing and is guarded wherever it is used.
            _repository = Me.ArgumentNull(repository, NameOf(repository), ".ctor")
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
            _userEmploymentId = userEmploymentId
            ' A missing preset is replaced by an empty QuickMeetingPreset, so CreateMeeting can
            ' read _preset without a null check.
            _preset = If(preset, New QuickMeetingPreset)
            _getNameCommand = getNameCommand
            _selectEmploymentCommand = selectEmploymentCommand
            _selectCustomerCommand = selectCustomerCommand
            _selectCustomerAddressCommand = selectCustomerAddressCommand
            _selectCategoryAndGroupCommand = selectCategoryGroupCommand
            _selectSprintCommand = selectSprintCommand
            _selectCustomerProjectCommand = selectCustomerProjectCommand
            ' Without a copy command the executor stays Nothing, and CreateMeetingAsync and
            ' SaveNewMeeting then skip all copy and save steps for template data.
            _copyMeetingDataExecutor = copyMeetingDataCommand?.GetCopyMeetingDataExecutor()

            ' The enum lists are built synchronously here, so they are available before
            ' InitializeAsync runs.
            LoadEnums(enumNamesService)

            _RTfTemplates = viewmodelsFactory.GetRtfTemplatesViewModel()
        End Sub

        Public ReadOnly Property RTfTemplates As RtfTemplateViewModel
            Get
                Return _RTfTemplates
            End Get
        End Property

        Private _states As New List(Of State)

        ''' <summary>
        ''' The setter compares by reference, so any different enumerable replaces the list with a
        ''' ToList copy and raises change even when the contents are equal; the other list
        ''' properties follow the same pattern.
        ''' </summary>
        Public Property States As IEnumerable(Of State)
            Get
                Return _states
            End Get
            Set(value As IEnumerable(Of State))
                If Not Object.Equals(_states, value) Then
                    _states = value.ToList
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _businesses As New List(Of Business)

        Public Property Businesses As IEnumerable(Of Business)
            Get
                Return _businesses
            End Get
            Set(value As IEnumerable(Of Business))
                If Not Object.Equals(_businesses, value) Then
                    _businesses = value.ToList
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _departments As New List(Of Department)

        Public Property Departments As IEnumerable(Of Department)
            Get
                Return _departments
            End Get
            Set(value As IEnumerable(Of Department))
                If Not Object.Equals(_departments, value) Then
                    _departments = value.ToList
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private Sub LoadEnums(enumNamesService As IEnumNamesService)
            ' Each enum value is paired with a display name from enumNamesService and its integer
            ' value; without the service, the ?. call gives Nothing for every name.
            _visibilities = NameValuePair(Of Enums.Sichtbarkeitslevel).CreateList(Of Integer)(Function(s) enumNamesService?.GetName(s),
                                                                                             Function(s) CInt(s.Value))
            _privacys = NameValuePair(Of Enums.TerminPrivatStati).CreateList(Of Integer)(Function(s) enumNamesService?.GetName(s),
                                                                                         Function(s) CInt(s.Value))
        End Sub

        Private _visibilities As New List(Of NameValuePair(Of Enums.Sichtbarkeitslevel))

        Public Property Visibilities As IEnumerable(Of NameValuePair(Of Enums.Sichtbarkeitslevel))
            Get
                Return _visibilities
            End Get
            Set(value As IEnumerable(Of NameValuePair(Of Enums.Sichtbarkeitslevel)))
                If Not Object.Equals(_visibilities, value) Then
                    _visibilities = value.ToList
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _privacys As New List(Of NameValuePair(Of Enums.TerminPrivatStati))

        Public Property Privacys As IEnumerable(Of NameValuePair(Of Enums.TerminPrivatStati))
            Get
                Return _privacys
            End Get
            Set(value As IEnumerable(Of NameValuePair(Of Enums.TerminPrivatStati)))
                If Not Object.Equals(_privacys, value) Then
                    _privacys = value.ToList
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Private _meeting As Meeting

        ''' <summary>
        ''' Replacing the meeting is the only place where the wrapper properties are refreshed as a
        ''' group.
        ''' </summary>
        Public Property Meeting As Meeting
            Get
                Return _meeting
            End Get
            Set(value As Meeting)
                ' A change is raised for every wrapper that reads _meeting so bound fields update
                ' together; a new wrapper property over _meeting has to be added to this list, or
                ' it will show stale data after a meeting switch.
                If Not Object.Equals(value, _meeting) Then
                    _meeting = value
                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(Titel))
                    OnPropertyChanged(NameOf(IsOpen))
                    OnPropertyChanged(NameOf(StartDate))
                    OnPropertyChanged(NameOf(StartTime))
                    OnPropertyChanged(NameOf(EndDate))
                    OnPropertyChanged(NameOf(EndTime))
                    OnPropertyChanged(NameOf(RtfText))
                    OnPropertyChanged(NameOf(Customer))
                    OnPropertyChanged(NameOf(CustomerAddress))
                    OnPropertyChanged(NameOf(CustomerProject))
                    OnPropertyChanged(NameOf(WholeDay))
                    OnPropertyChanged(NameOf(Privacy))
                    OnPropertyChanged(NameOf(Visibility))
                    OnPropertyChanged(NameOf(Street))
                    OnPropertyChanged(NameOf(Postcode))
                    OnPropertyChanged(NameOf(City))
                    OnPropertyChanged(NameOf(CategoryGroupName))
                    OnPropertyChanged(NameOf(Sprint))
                    OnPropertyChanged(NameOf(BusinessId))
                    OnPropertyChanged(NameOf(DepartmentId))
                    OnPropertyChanged(NameOf(StateId))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Every wrapper setter and every Select/Remove method checks this; without a meeting the
        ''' setters do nothing and the getters return defaults.
        ''' </summary>
        Public ReadOnly Property IsMeetingSelected As Boolean
            Get
                Return _meeting Is Nothing = False
            End Get
        End Property

        Public Property Titel As String
            Get
                Return _meeting?.Title
            End Get
            Set(value As String)
                If Me.IsMeetingSelected AndAlso Not Object.Equals(value, _meeting.Title) Then
                    _meeting.Title = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property IsOpen As Boolean
            Get
                Return If(_meeting?.IsOpen, False)
            End Get
            Set(value As Boolean)
                ' NotIsOpen and CanEditEndDate are both derived from IsOpen, so their changes are
                ' raised here as well.
                If Me.IsMeetingSelected AndAlso
                    _meeting.IsOpen <> value Then
                    _meeting.IsOpen = value

                    OnMeetingChanged()
                    OnPropertyChanged(NameOf(NotIsOpen))
                    OnPropertyChanged(NameOf(CanEditEndDate))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Inverse view of IsOpen. The setter acts only when IsOpen equals the value: with IsOpen
        ''' True, setting NotIsOpen to False does nothing, and setting it to True flips IsOpen to
        ''' False.
        ''' </summary>
        Public Property NotIsOpen As Boolean
            Get
                Return Not IsOpen
            End Get
            Set(value As Boolean)
                If Me.IsMeetingSelected AndAlso
                    _meeting.IsOpen = value Then
                    _meeting.IsOpen = Not value

                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(IsOpen))
                    OnPropertyChanged(NameOf(CanEditEndDate))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Held by the view model, not by the meeting, so it keeps its value when Meeting is
        ''' replaced.
        ''' </summary>
        Private _meetingIsLongerThenOneDay As Boolean = False

        Public Property LongerThanOneDay As Boolean
            Get
                Return _meetingIsLongerThenOneDay
            End Get
            Set(value As Boolean)
                If _meetingIsLongerThenOneDay <> value Then
                    _meetingIsLongerThenOneDay = value

                    ' Switching on resets End to two hours after Begin, for example Begin 09:00
                    ' gives End 11:00 on the same day; switching off leaves End as it is. This
                    ' line reads _meeting directly, so a meeting must already be set.
                    If _meetingIsLongerThenOneDay Then _meeting.End = _meeting.Begin.AddHours(2)

                    OnPropertyChanged()
                    OnPropertyChanged(NameOf(EndDate))
                    OnPropertyChanged(NameOf(EndTime))
                    OnPropertyChanged(NameOf(CanEditEndDate))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The end date is editable only for a multi-day meeting that is not open.
        ''' </summary>
        Public ReadOnly Property CanEditEndDate As Boolean
            Get
                Return LongerThanOneDay AndAlso NotIsOpen
            End Get
        End Property

        Public Property WholeDay As Boolean
            Get
                Return If(_meeting?.IsWholeDay, False)
            End Get
            Set(value As Boolean)
                If Me.IsMeetingSelected AndAlso
                    _meeting.IsWholeDay <> value Then
                    _meeting.IsWholeDay = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' All four date getters fall back to Date.Now when no meeting is set; StartDate replaces
        ''' the whole Begin value with the one given.
        ''' </summary>
        Public Property StartDate As Date
            Get
                Return If(_meeting?.Begin, Date.Now)
            End Get
            Set(value As Date)
                If Me.IsMeetingSelected AndAlso _meeting.Begin <> value Then
                    _meeting.Begin = value
                    OnMeetingChanged()
                    CheckMeetingDate()
                End If
            End Set
        End Property

        Public Property StartTime As Date
            Get
                Return If(_meeting?.Begin, Date.Now)
            End Get
            Set(value As Date)
                If Me.IsMeetingSelected AndAlso _meeting.Begin <> value Then
                    ' Unlike StartDate, this merges the value into the existing Begin through
                    ' AddTimeToDate instead of replacing Begin, although the change test compares
                    ' the full Begin value.
                    _meeting.Begin = AddTimeToDate(_meeting.Begin, value)
                    OnMeetingChanged()
                    CheckMeetingDate()
                End If
            End Set
        End Property

        Public Property EndDate As Date
            Get
                Return If(_meeting?.End, Date.Now)
            End Get
            Set(value As Date)
                If Me.IsMeetingSelected AndAlso _meeting.End <> value Then
                    _meeting.End = value
                    OnMeetingChanged()
                    CheckMeetingDate()
                End If
            End Set
        End Property

        Public Property EndTime As Date
            Get
                Return If(_meeting?.End, Date.Now)
            End Get
            Set(value As Date)
                If Me.IsMeetingSelected AndAlso _meeting.End <> value Then
                    ' As with StartTime, the new value is merged into the current End through
                    ' AddTimeToDate.
                    _meeting.End = AddTimeToDate(_meeting.End, value)
                    OnMeetingChanged()
                    CheckMeetingDate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Keeps End from falling before Begin. With Begin 14:00 and End 13:00, End becomes 16:00;
        ''' the recursive call then finds End not earlier than Begin and only raises notifications.
        ''' EndDate and EndTime are always raised, because a start edit can move the end.
        ''' </summary>
        Private Sub CheckMeetingDate()
            If _meeting.End < _meeting.Begin Then
                _meeting.End = _meeting.Begin.AddHours(2)
                CheckMeetingDate()
            End If

            OnPropertyChanged(NameOf(EndDate))
            OnPropertyChanged(NameOf(EndTime))
        End Sub

        Public Property RtfText As String
            Get
                Return _meeting?.Text
            End Get
            Set(value As String)
                If Me.IsMeetingSelected AndAlso
                    _meeting.Text <> value Then
                    _meeting.Text = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The customer, address and project names are read-only here; they change only through the
        ''' Select and Remove methods, which raise these names explicitly.
        ''' </summary>
        Public ReadOnly Property Customer As String
            Get
                Return _meeting?.CustomerName
            End Get
        End Property

        Public ReadOnly Property CustomerAddress As String
            Get
                Return _meeting?.CustomerAddressName
            End Get
        End Property

        Public ReadOnly Property CustomerProject As String
            Get
                Return _meeting?.CustomerProjectName
            End Get
        End Property

        Public Property Street As String
            Get
                Return _meeting?.Street
            End Get
            Set(value As String)
                If Me.IsMeetingSelected AndAlso
                    _meeting.Street <> value Then
                    _meeting.Street = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property Postcode As String
            Get
                Return _meeting?.PostCode
            End Get
            Set(value As String)
                If Me.IsMeetingSelected AndAlso
                    _meeting.PostCode <> value Then
                    _meeting.PostCode = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property City As String
            Get
                Return _meeting?.City
            End Get
            Set(value As String)
                If Me.IsMeetingSelected AndAlso
                    _meeting.City <> value Then
                    _meeting.City = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public ReadOnly Property CategoryGroupName As String
            Get
                ' With no meeting, both interpolated parts are Nothing, which gives " / ".
                Return $"{_meeting?.CategoryName} / {_meeting?.GroupName}"
            End Get
        End Property

        Public ReadOnly Property Sprint As String
            Get
                Return _meeting?.SprintName
            End Get
        End Property

        Public Property BusinessId As Guid
            Get
                ' Guid.Empty stands both for no meeting and for the "all businesses" entry from
                ' GetBusiness; the setter stores Guid.Empty as is.
                Return If(_meeting?.BusinessUID, Guid.Empty)
            End Get
            Set(value As Guid)
                If Me.IsMeetingSelected AndAlso
                    Not Object.Equals(_meeting.BusinessUID, value) Then
                    _meeting.BusinessUID = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property DepartmentId As Guid
            Get
                Return If(_meeting?.DepartmentUID, Guid.Empty)
            End Get
            Set(value As Guid)
                If Me.IsMeetingSelected AndAlso
                    Not Object.Equals(_meeting.DepartmentUID, value) Then
                    _meeting.DepartmentUID = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property StateId As Guid
            Get
                Return If(_meeting?.StateUID, Guid.Empty)
            End Get
            Set(value As Guid)
                If Me.IsMeetingSelected AndAlso
                        Not Object.Equals(_meeting.StateUID, value) Then
                    ' Guid.Empty, the "none" entry added by GetStates, is stored as a null state,
                    ' and the getter maps null back to Guid.Empty, so the list selection
                    ' round-trips.
                    _meeting.StateUID = If(value = Guid.Empty, New Guid?(), value)
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property Privacy As Enums.TerminPrivatStati
            Get
                ' Without a meeting, Privacy reports Offen and Visibility reports ohne.
                Return If(_meeting?.Private, Enums.TerminPrivatStati.Offen)
            End Get
            Set(value As Enums.TerminPrivatStati)
                If Me.IsMeetingSelected AndAlso
                        _meeting.Private <> value Then
                    _meeting.Private = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        Public Property Visibility As Enums.Sichtbarkeitslevel
            Get
                Return If(_meeting?.VisibilityLevel, Enums.Sichtbarkeitslevel.ohne)
            End Get
            Set(value As Enums.Sichtbarkeitslevel)
                If Me.IsMeetingSelected AndAlso
                        _meeting.VisibilityLevel <> value Then
                    _meeting.VisibilityLevel = value
                    OnMeetingChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName fills in the calling property, so each wrapper setter raises its own
        ''' name; the Select/Remove methods run outside a property and pass the name explicitly.
        ''' Nothing is raised without a meeting.
        ''' </summary>
        Private Sub OnMeetingChanged(<CallerMemberName> Optional propertyName As String = Nothing)
            If Me.IsMeetingSelected Then OnPropertyChanged(propertyName)
        End Sub

        Private _participants As New ObservableCollection(Of Participant)

        Public Property Participants As ObservableCollection(Of Participant)
            Get
                Return _participants
            End Get
            Set(value As ObservableCollection(Of Participant))
                If Not Object.Equals(_participants, value) Then
                    _participants = value
                    OnPropertyChanged()

                    ' Replacing the collection also selects its first participant, or Nothing when
                    ' it is empty.
                    Me.SelectedParticipant = value.FirstOrDefault
                End If
            End Set
        End Property

        Private _selectedParticipant As Participant

        Public Property SelectedParticipant As Participant
            Get
                Return _selectedParticipant
            End Get
            Set(value As Participant)
                If Not Object.Equals(_selectedParticipant, value) Then
                    _selectedParticipant = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' RemoveParticipant relies on this to skip removal when no participant is selected.
        ''' </summary>
        Public ReadOnly Property IsParticipantSelected As Boolean
            Get
                Return _selectedParticipant Is Nothing = False
            End Get
        End Property

        Private _templates As New ObservableCollection(Of Meeting)

        Public Property Templates As ObservableCollection(Of Meeting)
            Get
                Return _templates
            End Get
            Set(value As ObservableCollection(Of Meeting))
                If Not Object.Equals(_templates, value) Then
                    _templates = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raised on every change of SelectedTemplate, including a change to Nothing; a meeting is
        ''' built from the template only when CreateMeetingFromSelectedTemplateAsync is called.
        ''' </summary>
        Public Event NotifySelectedTemplateChanged(sender As Object, template As Meeting)

        Private Sub OnSelectedTemplateChanged(template As Meeting)
            RaiseEvent NotifySelectedTemplateChanged(Me, template)
        End Sub

        Private _selectedTemplate As Meeting

        Public Property SelectedTemplate As Meeting
            Get
                Return _selectedTemplate
            End Get
            Set(value As Meeting)
                If Not Object.Equals(_selectedTemplate, value) Then
                    _selectedTemplate = value
                    OnPropertyChanged()

                    OnSelectedTemplateChanged(value)
                End If
            End Set
        End Property

        Private Function GetStates() As IEnumerable(Of State)
            ' Loads the meeting-status states (Terminstatus), then puts a localized "none" entry
            ' with Guid.Empty at index 0 as an empty choice that StateId maps to a null state.
            Dim result = _repository.States.GetStates(Enums.StatuswerteTypen.Terminstatus, False).ToList
            result.Insert(0, New State With {
                          .Name = _localizationService?.None,
                          .StateUID = Guid.Empty,
                          .Type = Enums.StatuswerteTypen.Terminstatus})
            Return result
        End Function

        Private Function GetBusiness() As IEnumerable(Of Business)
            Dim result = _repository.Businesses.GetAllBusinesses(False).ToList
            ' A localized "all businesses" entry with Guid.Empty and Color -1 goes first;
            ' GetDepartments does the same for departments.
            result.Insert(0, New Business With {
                          .BusinessUID = Guid.Empty,
                          .Name = _localizationService?.AllBusinesses,
                          .Color = -1})
            Return result
        End Function

        Private Function GetDepartments() As IEnumerable(Of Department)
            Dim result = _repository.Departments.GetAllDepartments(False).ToList
            result.Insert(0, New Department With {
                          .DepartmentUID = Guid.Empty,
                          .Name = _localizationService?.AllDepartments,
                          .Color = -1})
            Return result
        End Function

        Private Function GetTemplates() As IEnumerable(Of Meeting)
            Return _repository.Meetings.GetMeetingTemplates()
        End Function

        Private _getNameCommand As IGetObjectNameCommand

        ''' <summary>
        ''' Each Set*Name helper writes a localized placeholder when the name command is missing or
        ''' the id is empty, and otherwise asks the command for the name; all of them run on
        ''' CreateMeeting's background task.
        ''' </summary>
        Private Sub SetCategoryName(targetMeeting As Meeting)
            If _getNameCommand Is Nothing Or targetMeeting.CategoryUID Is Nothing Then
                targetMeeting.CategoryName = _localizationService?.NoCategoryLongName
                Return
            End If
            targetMeeting.CategoryName = _getNameCommand?.GetCategoryName(targetMeeting.CategoryUID.Value)
        End Sub

        Private Sub SetGroupName(targetMeeting As Meeting)
            If _getNameCommand Is Nothing OrElse targetMeeting.GroupUID Is Nothing Then
                targetMeeting.GroupName = _localizationService?.NoGroupLongName
                Return
            End If
            targetMeeting.GroupName = _getNameCommand?.GetGroupName(targetMeeting.GroupUID.Value)
        End Sub

        Private Sub SetCustomerName(targetMeeting As Meeting)
            If _getNameCommand Is Nothing OrElse targetMeeting.CustomerUID Is Nothing Then
                targetMeeting.CustomerName = _localizationService?.NoCustomerAssigned
                Return
            End If
            targetMeeting.CustomerName = _getNameCommand.GetCustomerName(targetMeeting.CustomerUID.Value)
        End Sub

        Private Sub SetCustomerProjectName(targetMeeting As Meeting)
            If _getNameCommand Is Nothing OrElse targetMeeting.CustomerProjectUID Is Nothing Then
                targetMeeting.CustomerProjectName = _localizationService?.NoCustomerProjectAssigned
                Return
            End If
            targetMeeting.CustomerProjectName = _getNameCommand.GetCustomerProjectName(targetMeeting.CustomerProjectUID.Value)
        End Sub

        Private Sub SetCustomerAddress(targetMeeting As Meeting)
            ' Without a customer there is no address to look up, so only the placeholder name is
            ' set.
            If _getNameCommand Is Nothing OrElse targetMeeting.CustomerUID Is Nothing Then
                targetMeeting.CustomerAddressName = _localizationService?.NoAddressLongName
                Return
            End If
            Dim address As Global.Models.CustomerManagement.CustomerAddress = Nothing
            If targetMeeting.CustomerAddressUID Is Nothing Then
                With _repository.CustomerAddresses
                    ' With no address id, the customer's address with the lowest SortId is used;
                    ' if the customer has no addresses, the result is Nothing.
                    address = .GetCustomerAddresses({targetMeeting.CustomerUID.Value}).OrderBy(Function(s) s.SortId).FirstOrDefault
                End With
            Else
                address = _repository.CustomerAddresses.GetAddress(targetMeeting.CustomerAddressUID.Value)
            End If
            ' A found address overwrites the address id, name, street, postcode and city on the
            ' meeting, replacing any street data from the preset.
            If Not address Is Nothing Then
                targetMeeting.CustomerAddressUID = address.CustomerAddressUID
                targetMeeting.CustomerAddressName = address.Name
                targetMeeting.Street = address.Street
                targetMeeting.PostCode = address.PostCode
                targetMeeting.City = address.City
            Else
                targetMeeting.CustomerAddressName = _localizationService?.NoAddressLongName
            End If
        End Sub

        Private Sub SetSprintName(targetMeeting As Meeting)
            If _getNameCommand Is Nothing OrElse targetMeeting.SprintUID Is Nothing Then
                targetMeeting.SprintName = _localizationService?.NotAssigned
                Return
            End If
            targetMeeting.SprintName = _getNameCommand.GetSprintName(targetMeeting.SprintUID.Value)
        End Sub

        Private Sub SetDefaultCategoryAndGroup(targetMeeting As Meeting)
            ' Takes the first Kundenbetrieb category and then the first Kundenbetrieb group that
            ' is allowed with it.
            Dim category = _repository.Categories.GetCategories(Enums.KategorieTypen.Kundenbetrieb, False).FirstOrDefault
            If Not category Is Nothing Then
                Dim group = _repository.Groups.GetGroups(Enums.GruppeTypen.Kundenbetrieb, False).
                    FirstOrDefault(Function(s)
                                       ' A group qualifies when it is not restricted, or when it
                                       ' is restricted and lists the chosen category.
                                       Return If(s.OnlyForDefinedCategories, s.Categories.Contains(category.CategoryUID), True)
                                   End Function)
                ' Fields are set only when both a category and a group are found; otherwise the
                ' meeting keeps whatever the preset gave it.
                If Not group Is Nothing Then
                    targetMeeting.CategoryName = category.Name
                    targetMeeting.CategoryUID = category.CategoryUID
                    targetMeeting.GroupUID = group.GroupUID
                    targetMeeting.GroupName = group.Name
                End If
            End If
        End Sub

        Private Sub SetDefaultNames(targetMeeting As Meeting)
            ' Only a blank or whitespace title is replaced by the localized default.
            If String.IsNullOrWhiteSpace(targetMeeting.Title) Then targetMeeting.Title = _localizationService?.NewMeeting
        End Sub

        ''' <summary>
        ''' Builds one participant for each employment in the preset plus the current user, all
        ''' bound to the given meeting id.
        ''' </summary>
        Private Function AddParticipants(preset As QuickMeetingPreset, Optional meetingID? As Guid = Nothing) As IEnumerable(Of Participant)
            ' The HashSet merges duplicates and the current user. For example, preset {A, B, A}
            ' plus user U gives {A, B, U}, so three participants are created, with U as
            ' Verantwortlich and A and B as Teilnehmer.
            Dim toLoad As New HashSet(Of Guid)(If(preset?.Participants, New Guid() {}))
            toLoad.Add(_userEmploymentId)
            Dim employments = _repository.Employment.GetEmployments(toLoad.Distinct)
            Dim result As New List(Of Participant)
            For Each employmentItem In employments
                Dim item = New Participant With {
                    .DepartmentColor = employmentItem.DepartmentColor,
                    .DepartmentName = employmentItem.DepartmentName,
                    .EmployeeCategory = employmentItem.Category,
                    .FactoryColor = employmentItem.BusinessColor,
                    .FactoryName = employmentItem.BusinessName,
                    .MeetingUID = If(meetingID.HasValue, meetingID.Value, preset.MeetingUID),
                    .ParticipantUID = Guid.NewGuid,
                    .ParticipationType = If(employmentItem.EmploymentUID = _userEmploymentId, Enums.TeilnehmerTypen.Verantwortlich, Enums.TeilnehmerTypen.Teilnehmer),
                    .State = Enums.TerminTeilnahmeStatus.[nothing],
                    .Type = ParticipantType.Employee,
                    .TypeItemFoto = employmentItem.EmployeeFoto,
                    .TypeItemName = employmentItem.EmployeeName,
                    .TypeItemShortName = employmentItem.EmployeeShortName,
                    .TypeItemUID = employmentItem.EmploymentUID}
                result.Add(item)
            Next
            Return result
        End Function

        ''' <summary>
        ''' SaveNewMeeting refuses to save unless at least one participant has the Verantwortlich
        ''' role.
        ''' </summary>
        Private Function CheckParticipantsHasLeader() As Boolean
            Return _participants.
                Where(Function(s) s.ParticipationType = Enums.TeilnehmerTypen.Verantwortlich).Count > 0
        End Function

#Region "Participants"

        Private _selectEmploymentCommand As ISelectEmploymentCommand

        Public Sub AddEmploymentParticipant()
            If _selectEmploymentCommand Is Nothing Then Return
            ' The ids of the current employee participants are handed to the picker together with
            ' the fixed arguments True, Nothing and Nothing.
            Dim employments = _selectEmploymentCommand.GetEmployments(_participants.
                Where(Function(s) s.Type = ParticipantType.Employee).
                Select(Function(s) s.TypeItemUID).
                Distinct, True, Nothing, Nothing)

            ' When nothing is picked, the method returns without adding anyone or setting
            ' HasChanges.
            If employments Is Nothing OrElse employments.Count = 0 Then Return
            For Each employmentItem In employments
                Dim item = New Participant With {
                    .DepartmentColor = employmentItem.DepartmentColor,
                    .DepartmentName = employmentItem.DepartmentName,
                    .EmployeeCategory = employmentItem.Category,
                    .FactoryColor = employmentItem.BusinessColor,
                    .FactoryName = employmentItem.BusinessName,
                    .MeetingUID = _meeting.MeetingUID,
                    .ParticipantUID = Guid.NewGuid,
                    .ParticipationType = If(employmentItem.EmploymentUID = _userEmploymentId, Enums.TeilnehmerTypen.Verantwortlich, Enums.TeilnehmerTypen.Teilnehmer),
                    .State = Enums.TerminTeilnahmeStatus.[nothing],
                    .Type = ParticipantType.Employee,
                    .TypeItemFoto = employmentItem.EmployeeFoto,
                    .TypeItemName = employmentItem.EmployeeName,
                    .TypeItemShortName = employmentItem.EmployeeShortName,
                    .TypeItemUID = employmentItem.EmploymentUID}
                _participants.Add(item)
            Next
            ' HasChanges is set only after at least one participant has been added.
            Me.HasChanges = True
        End Sub

        Public Sub RemoveParticipant()
            If IsParticipantSelected Then
                ' Removal is by reference; SelectedParticipant is not changed here.
                _participants.Remove(_selectedParticipant)
                Me.HasChanges = True
            End If
        End Sub

#End Region

#Region "Customers"

        Private _selectCustomerCommand As ISelectCustomerCommand

        Public Sub SelectCustomer()
            ' Does nothing without a picker or a meeting; a Nothing result from the picker leaves
            ' the meeting unchanged.
            If _selectCustomerCommand Is Nothing OrElse Not IsMeetingSelected Then Return
            Dim selectedCustomer = _selectCustomerCommand.SelectCustomer
            If Not selectedCustomer Is Nothing Then
                _meeting.CustomerName = selectedCustomer.Name
                _meeting.CustomerUID = selectedCustomer.CustomerUID
                ' The name is passed explicitly because this runs outside the Customer property.
                OnMeetingChanged("Customer")
            End If
        End Sub

        Public Sub RemoveCustomer()
            If Not IsMeetingSelected Then Return
            ' Clearing the customer leaves the address and project fields untouched.
            _meeting.CustomerName = _localizationService?.NoCustomerAssigned
            _meeting.CustomerUID = Nothing
            OnMeetingChanged("Customer")
        End Sub

#End Region

#Region "Customer addresses"

        Private _selectCustomerAddressCommand As ISelectCustomerAddressCommand

        Public Sub SelectCustomerAddress()
            If _selectCustomerAddressCommand Is Nothing OrElse Not IsMeetingSelected Then Return
            ' Addresses belong to a customer, so the user is asked for one first; the method stops
            ' if none is chosen.
            If Not _meeting.CustomerUID.HasValue Then
                SelectCustomer()
                If Not _meeting.CustomerUID.HasValue Then Return
            End If
            Dim selectedAddress = _selectCustomerAddressCommand.GetCustomerAddress(_meeting.CustomerUID.Value)
            If Not selectedAddress Is Nothing Then
                ' The picker's address fields are copied onto the meeting. Street, postcode and
                ' city are raised separately because OnMeetingChanged raises only one name.
                _meeting.CustomerAddressName = selectedAddress.Bezeichnung
                _meeting.CustomerAddressUID = selectedAddress.BetriebUID
                _meeting.Street = selectedAddress.Strasse
                _meeting.PostCode = selectedAddress.PLZ
                _meeting.City = selectedAddress.Ort

                OnMeetingChanged("CustomerAddress")
                OnPropertyChanged(NameOf(Street))
                OnPropertyChanged(NameOf(Postcode))
                OnPropertyChanged(NameOf(City))
            End If
        End Sub

        Public Sub RemoveCustomerAddress()
            If Not IsMeetingSelected Then Return
            ' Only the address name and id are cleared; the street, postcode and city copied
            ' earlier stay on the meeting.
            _meeting.CustomerAddressName = _localizationService?.NotAssigned
            _meeting.CustomerAddressUID = Nothing
            OnMeetingChanged("CustomerAddress")
        End Sub

#End Region

#Region "Category and group"

        Private _selectCategoryAndGroupCommand As ISelectCategoryGroupCommand

        Public Sub SelectCategoryAndGroup()
            If _selectCategoryAndGroupCommand Is Nothing OrElse Not IsMeetingSelected Then Return
            ' Asks for a Kundenbetrieb category and group; Item1 holds the category and Item2
            ' holds the group.
            Dim result = _selectCategoryAndGroupCommand.GetCategoryAndGroup(Enums.KategorieTypen.Kundenbetrieb, Enums.GruppeTypen.Kundenbetrieb, False, False)
            If Not result Is Nothing Then
                _meeting.CategoryName = result.Item1.Name
                _meeting.CategoryUID = result.Item1.CategoryUID
                _meeting.GroupUID = result.Item2.GroupUID
                _meeting.GroupName = result.Item2.Name
                OnMeetingChanged("CategoryGroupName")
            End If
        End Sub

#End Region

#Region "Sprints"

        Private _selectSprintCommand As ISelectSprintCommand

        Public Sub SelectSprint()
            If _selectSprintCommand Is Nothing OrElse Not IsMeetingSelected Then Return
            ' The current sprint id, possibly Nothing, is passed to the picker.
            Dim selectedSprint = _selectSprintCommand.SelectSprint(_meeting?.SprintUID)
            If Not selectedSprint Is Nothing Then
                _meeting.SprintUID = selectedSprint.SprintUID
                _meeting.SprintName = selectedSprint.Name
                OnMeetingChanged("Sprint")
            End If
        End Sub

        Public Sub RemoveSprint()
            If Not IsMeetingSelected Then Return
            _meeting.SprintName = _localizationService?.NotAssigned
            _meeting.SprintUID = Nothing
            OnMeetingChanged("Sprint")
        End Sub

#End Region

#Region "Projects"

        Private _selectCustomerProjectCommand As ISelectCustomerProjectCommand

        Public Sub SelectCustomerProject()
            If _selectCustomerProjectCommand Is Nothing OrElse Not IsMeetingSelected Then Return
            ' A project also needs a customer, so the same customer-first step as in
            ' SelectCustomerAddress applies.
            If Not _meeting.CustomerUID.HasValue Then
                SelectCustomer()
                If Not _meeting.CustomerUID.HasValue Then Return
            End If
            Dim project = _selectCustomerProjectCommand.GetProject(_meeting.CustomerUID.Value)
            If Not project Is Nothing Then
                _meeting.CustomerProjectName = project.Name
                _meeting.CustomerProjectUID = project.ProjectUID
                OnMeetingChanged("CustomerProject")
            End If
        End Sub

        Public Sub RemoveCustomerProject()
            If Not IsMeetingSelected Then Return
            _meeting.CustomerProjectName = _localizationService?.NotAssigned
            _meeting.CustomerProjectUID = Nothing
            OnMeetingChanged("CustomerProject")
        End Sub

#End Region

#Region "Initialization"

        Private _preset As New QuickMeetingPreset

        ''' <summary>
        ''' The order matters: lookup lists and templates load first, then the RTF templates, and
        ''' only then is the meeting created from the stored preset; a failed creation assigns
        ''' Nothing to Meeting.
        ''' </summary>
        Public Async Function InitializeAsync() As Task
            Await Me.LoadMetaData
            Await Me.RTfTemplates.InitializeAsync
            Me.Meeting = Await CreateMeeting(_preset)
        End Function

        Private Async Function LoadMetaData() As Task
            Try
                IsBusy = True
                ' All four repository queries run together on one background task, and their
                ' results are assigned to the bindable properties after the await.
                With Await Task.Factory.StartNew(Function() Tuple.Create(GetStates, GetBusiness(), GetDepartments, GetTemplates))
                    States = .Item1
                    Businesses = .Item2
                    Departments = .Item3
                    Me.Templates = New ObservableCollection(Of Meeting)(.Item4)
                End With
            Catch ex As Exception
                ' On failure, only the message is passed to the handler, and the lists keep their
                ' previous contents.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingMetadata)
            Finally
                IsBusy = False
            End Try
        End Function

#End Region

#Region "Meetings"

        Public Async Function CreateMeeting(preset As QuickMeetingPreset) As Task(Of Meeting)
            Try
                IsBusy = True
                ' The preset builds the base meeting for the current user; the id and type are
                ' then always overwritten.
                Dim newMeeting As Meeting = preset.NewMeeting(_userEmploymentId)
                newMeeting.MeetingUID = Guid.NewGuid
                newMeeting.Type = Enums.TerminArten.Meeting
                With Await Task.Factory.StartNew(Function()
                                                     ' Defaults are used only when the stored _preset has
                                                     ' neither a category nor a group id; if either one
                                                     ' is present, both names are resolved from the
                                                     ' meeting's ids.
                                                     If Not _preset.CategoryUID.HasValue AndAlso Not _preset.GroupUID.HasValue Then
                                                         SetDefaultCategoryAndGroup(newMeeting)
                                                     Else
                                                         SetCategoryName(newMeeting)
                                                         SetGroupName(newMeeting)
                                                     End If
                                                     SetCustomerName(newMeeting)
                                                     SetCustomerAddress(newMeeting)
                                                     SetCustomerProjectName(newMeeting)
                                                     SetSprintName(newMeeting)
                                                     SetDefaultNames(newMeeting)
                                                     ' Participants are bound to the id just assigned to
                                                     ' the new meeting.
                                                     Return Tuple.Create(AddParticipants(preset, newMeeting.MeetingUID))
                                                 End Function)

                    ' Replacing Participants also selects the first one.
                    Me.Participants = New ObservableCollection(Of Participant)(.Item1)
                End With
                Return newMeeting
            Catch ex As Exception
                ' On failure, the handler is called and the method falls through to return
                ' Nothing.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingMetadata, ex, NameOf(CreateMeeting))
            Finally
                IsBusy = False
            End Try

            Return Nothing
        End Function

#End Region

        Public Async Function CreateMeetingFromSelectedTemplateAsync() As Task
            ' Does nothing when no template is selected.
            If _selectedTemplate Is Nothing Then Return
            Me.Meeting = Await Me.CreateMeetingAsync(_selectedTemplate)
        End Function

#Region "Save"

        Private _copyMeetingDataExecutor As CopyMeetingDataExecutor
        Public Async Function CreateMeetingAsync(meetingBase As Meeting) As Task(Of Meeting)
            Try
                Me.IsBusy = True
                Dim newMeeting = New Meeting
                ' Fields are copied from the template into a fresh Meeting, so the template itself
                ' is not modified; it then receives its own id and type and is marked as not a
                ' template.
                newMeeting.CopyFrom(meetingBase, Nothing)
                newMeeting.MeetingUID = Guid.NewGuid
                newMeeting.Type = Enums.TerminArten.Meeting
                newMeeting.IsTemplate = Enums.TerminIstVorlage.Nein

                If Not _copyMeetingDataExecutor Is Nothing Then
                    ' Participants, then tops, are copied from the template id to the new id
                    ' through the executor, which holds them until SaveNewMeeting.
                    Await _copyMeetingDataExecutor.CopyParticipantsAsync(meetingBase.MeetingUID, newMeeting.MeetingUID)
                    Await _copyMeetingDataExecutor.CopyTopsAsync(meetingBase.MeetingUID, newMeeting.MeetingUID)
                End If
                ' Participants come from the executor after the copy, or an empty collection when
                ' there is no executor.
                Me.Participants = New ObservableCollection(Of Participant)(If(_copyMeetingDataExecutor?.Participants, Enumerable.Empty(Of Participant)()))
                Return newMeeting
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingMetadata, ex, NameOf(CreateMeetingAsync))
            Finally
                Me.IsBusy = False
            End Try
            Return Nothing
        End Function

        Public Async Function SaveNewMeeting() As Task(Of Boolean)
            Try
                IsBusy = True
                ' The leader check throws, so the catch reports ErrorSavingData and False is
                ' returned before anything is staged.
                If Not CheckParticipantsHasLeader() Then Throw New Exception(_localizationService?.ErrorHasNoLeader(False))
                ' The meeting and all current participants are staged first and then saved by one
                ' SaveChanges call on a background task.
                _repository.Meetings.Add(_meeting)
                For Each i In _participants
                    _repository.Participants.Add(i)
                Next
                Await Task.Factory.StartNew(Sub() _repository.SaveChanges)

                If Not _copyMeetingDataExecutor Is Nothing Then
                    ' Copied template data is saved only after the meeting itself has been saved.
                    Await _copyMeetingDataExecutor.SaveDataAsync(False, True)
                End If

                Return True
            Catch ex As Exception
                _exceptionHandler?.HandleException(_localizationService?.ErrorSavingData, ex, NameOf(SaveNewMeeting))
            Finally
                IsBusy = False
            End Try

            Return False
        End Function

#End Region

    End Class
End Namespace
