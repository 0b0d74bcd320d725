' Holds the state behind a meeting editor: sub view models for notes, polls, documents, trips,
' protocols, reservations, lists, tasks, templates, reminders, alternatives, mails and posts, plus
' the meeting list, repository, service and command references, enum lookup lists and per-meeting
' fields. The constructor fills all of this in a fixed order. It stores the injected dependencies
' and pulls each command from the optional command factory. It then obtains every sub view model
' from the view model factory and subscribes to meeting-list selection and protocol property
' changes. Finally it enables sub view model handling, adds listeners and loads the enum lists.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports NodaTime
Imports ViewModels.CustomerManagement
Imports ViewModels.MeetingManagement.Commands
Imports TaskModels = Models.TaskManagement

Namespace MeetingManagement
Partial Public Class MeetingCenterViewModel
    Inherits AutoSaveViewModelBase
    Implements MeetingAlternativesViewModel.IAlternativesMessages


#Region "Fields"

    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so meeting ids can be added to it without a
    ''' null check.
    ''' </summary>
    Private _deletedMeetings As New List(Of Guid)


#Region "Subviewmodels"
    ''' <summary>
    ''' Like every sub view model property here, this is a ReadOnly auto property that is set only
    ''' in the constructor through its implicit backing field, and it is tagged UseForAutoSaving.
    ''' </summary>
    <UseForAutoSaving>
    Public ReadOnly Property NotesViewModel As Notes.NotesViewModel

    <UseForAutoSaving>
    Public ReadOnly Property PollsViewModel As MeetingPollsViewModel

    <UseForAutoSaving>
    Public ReadOnly Property DocumentsViewmodel As Documents.DocumentsViewModel

    <UseForAutoSaving>
    Public ReadOnly Property ServiceTripViewModel As ServiceTrips.ServiceTripsViewModel

    ''' <summary>
    ''' The constructor subscribes ProtocolsViewModel_PropertyChanged to this view model's
    ''' PropertyChanged event, so its property changes reach this class.
    ''' </summary>
    <UseForAutoSaving>
    Public ReadOnly Property ProtocolsViewModel As Common.ProtocolsViewModel

    <UseForAutoSaving>
    Public ReadOnly Property ReservationsViewModel As Rooms.EditReservationsViewModel

    <UseForAutoSaving>
    Public ReadOnly Property ListsViewModel As TreeLists.TreeListsViewModel

    <UseForAutoSaving>
    Public ReadOnly Property ParticipantTasks As ViewModels.TaskManagement.TaskListViewModel

    ''' <summary>
    ''' default Rtf template
    ''' </summary>
    <UseForAutoSaving>
    Public ReadOnly Property RtfTemplateViewModel As Common.RtfTemplateViewModel

    ''' <summary>
    ''' rtf template for agendaTop
    ''' </summary>
    <UseForAutoSaving>
    Public ReadOnly Property TopRtfTemplateViewModel As Common.RtfTemplateViewModel

    <UseForAutoSaving>
    Public ReadOnly Property RemindingsViewModel As Remindings.LinkedRemindingsViewModel

    ''' <summary>
    ''' Created by passing Me to the factory. This class implements
    ''' MeetingAlternativesViewModel.IAlternativesMessages, so the alternatives view model gets a
    ''' reference it can call back through.
    ''' </summary>
    <UseForAutoSaving>
    Public ReadOnly Property AlternativesViewModel As MeetingAlternativesViewModel

    ''' <summary>
    ''' Its SelectedMeetingChanged event is routed to HandleSelectedMeetingChanged, which links list
    ''' selection to this editor.
    ''' </summary>
    <UseForAutoSaving>
    Public ReadOnly Property MeetingList As MeetingListViewModel

    <UseForAutoSaving>
    Public ReadOnly Property Mails As Mails.StoredMailsViewModel

    <UseForAutoSaving>
    Public ReadOnly Property Posts As Posts.PostConversationViewModel

#End Region

#Region "Services"

    ''' <summary>
    ''' Always assigned from the constructor argument. The two fields below come from optional
    ''' parameters and stay Nothing when the caller omits them.
    ''' </summary>
    Private _repository As Models.MeetingManagement.IMeetingsUnitOfWork
    Private _services As Services.IServicesFactory
    Private _commands As Solrotro.ISolrotroCommandFactory

#End Region

#Region "AssignmentViewModel"

    ''' <summary>
    ''' The "_all" fields hold full sets, while _departments and _businesses start as empty lists
    ''' instead of Nothing.
    ''' </summary>
    Private _companies As IEnumerable(Of Models.Assignment.Company)
    Private _allDepartments As IEnumerable(Of Models.Assignment.Department)
    Private _departments As New List(Of Models.Assignment.Department)

    Private _allBusinesses As IEnumerable(Of Models.Assignment.Business)
    Private _businesses As New List(Of Models.Assignment.Business)

#End Region

#Region "Enum"
    ''' <summary>
    ''' Name/value pairs for enum pickers. Fields declared with New start empty, while the others
    ''' remain Nothing until something assigns them.
    ''' </summary>
    Private _locations As List(Of NameValuePair(Of TerminLocations))
    Private _notifyLevels As List(Of NameValuePair(Of NotificationLevel))

    Private _participantTypes As IEnumerable(Of NameValuePair(Of TeilnehmerTypen))
    Private _alternativeStates As IEnumerable(Of NameValuePair(Of TerminAlternativenStatus))
    Private _privacies As New List(Of NameValuePair(Of TerminPrivatStati))
    Private _types As New List(Of NameValuePair(Of TerminArten))
    Private _visibilities As New List(Of NameValuePair(Of Sichtbarkeitslevel))
    Private _votingTypes As IEnumerable(Of NameValuePair(Of TerminAlternativeVoting))

#End Region

#Region "Participants"

    Private _userParticipant As Models.MeetingManagement.Participant
    ''' <summary>
    ''' Satisfies the UserParticipantChanged event of
    ''' MeetingAlternativeVotingsViewModel.IParticipantMessages through the Implements clause, using
    ''' that interface's delegate type.
    ''' </summary>
    Public Event UserParticipantChanged As MeetingAlternativeVotingsViewModel.IParticipantMessages.UserParticipantChangedEventHandler Implements MeetingAlternativeVotingsViewModel.IParticipantMessages.UserParticipantChanged


    ''' <summary>
    ''' A fixed set of six participant types, created once per instance: Client, External, Partner,
    ''' MeetingPartner, Receiver and CopyReceiver.
    ''' </summary>
    Private _allowEditParticipationTyps As New List(Of TeilnehmerTypen) From {TeilnehmerTypen.Client, TeilnehmerTypen.External, TeilnehmerTypen.Partner, TeilnehmerTypen.MeetingPartner, TeilnehmerTypen.Receiver, TeilnehmerTypen.CopyReceiver}

#End Region

#Region "Meetings"

    ''' <summary>
    ''' _selectedMeeting holds the list entry type ListMeeting, while _meeting holds the full
    ''' Meeting model. They are separate fields of different types.
    ''' </summary>
    Private _selectedMeeting As Models.MeetingManagement.ListMeeting
    Private _meeting As Models.MeetingManagement.Meeting

#End Region


#End Region

#Region "Constructor"

    ''' <summary>
    ''' viewmodelsFactory is dereferenced directly, so it must not be Nothing. The commands and
    ''' services arguments may be Nothing, because every use of them goes through the ?. operator.
    ''' </summary>
    Sub New(repository As Models.MeetingManagement.IMeetingsUnitOfWork, viewmodelsFactory As Solrotro.ISolrotroViewModelsFactory, Optional services As Services.IServicesFactory = Nothing, Optional commands As Solrotro.ISolrotroCommandFactory = Nothing)
        MyBase.New()
        _repository = repository
        _commands = commands
        _services = services

        ' Each command field is fetched with ?., so when commands is Nothing all of these fields
        ' stay Nothing instead of throwing.
        _selectCustomerProjectCommand = commands?.GetSelectCustomerProjectCommand()

        _editTypesCommand = commands?.EditTypesCommand()
        _editStatesCommand = commands?.GetEditStatesCommand()

        _createTaskCommand = commands?.GetCreateTaskCommand()
        _selectTaskCommand = commands?.GetSelectTaskCommand()

        _createMeetingCommand = commands?.GetCreateMeetingCommand()
        _createQuickmessageCommand = commands?.GetCreateQuickMessageCommand()
        _duplicateMeetingCommand = commands?.GetDublicateMeetingCommand()

        _editCategoriesCommand = commands?.GetEditCategoriesCommand()
        _editGroupsCommand = commands?.GetEditGroupsCommand()

        _getRtfTemplatesCommand = commands?.GetRtfTemplatesCommand()

        _editPinsCommand = commands?.GetEditPinsCommand()

        _selectEmploymentCommand = commands?.GetSelectEmploymentCommand()
        _createExternalMeetingParticipantCommand = commands?.GetCreateExternalMeetingParticipantCommand()

        _showAgendaDiagrammCommand = commands?.GetShowAgendaDiagrammCommand()

        _selectCategoryGroupCommand = commands?.GetSelectCategoryGroupCommand()

        _selectContextCommand = commands?.GetSelectContextCommand()
        _selectProjectCommand = commands?.GetSelectProjectCommand()

        _selectCustomerAddressCommand = commands?.GetSelectCustomerAddressCommand()
        _selectCustomerCommand = commands?.GetSelectCustomerCommand()
        _selectAgendaStateCommand = commands?.GetSelectAgendaStateCommand()
        _selectAgendaParentTopCommand = commands?.GetSelectAgendaParentTopCommand()

        _selectCustomerContactPartnerCommand = commands?.GetSelectCustomerContactCommand()

        _printMeetingCommand = commands?.GetPrintMeetingCommand()

        _selectSprintCommand = commands?.GetSelectSprintCommand()
        ' Each sub view model is written to its property's backing field, because a ReadOnly auto
        ' property can only be set this way inside the constructor.
        _NotesViewModel = viewmodelsFactory.GetNotesViewModel()
        _PollsViewModel = viewmodelsFactory.GetMeetingPollsViewModel()
        _DocumentsViewmodel = viewmodelsFactory.GetDocumentsViewModel()
        _ServiceTripViewModel = viewmodelsFactory.GetServiceTripsViewModel()
        _ListsViewModel = viewmodelsFactory.GetTreeListViewModel()
        _ParticipantTasks = viewmodelsFactory.GetTaskListViewModel()
        _RtfTemplateViewModel = viewmodelsFactory.GetRtfTemplatesViewModel()
        ' A second call to the same factory method, so the default template and the agenda-top
        ' template each have their own property. Whether they are distinct objects depends on the
        ' factory.
        _TopRtfTemplateViewModel = viewmodelsFactory.GetRtfTemplatesViewModel()
        _ProtocolsViewModel = viewmodelsFactory.GetProtocolsViewModel()
        _ReservationsViewModel = viewmodelsFactory.GetEditReservationsViewModel()
        _RemindingsViewModel = viewmodelsFactory.GetLinkedRemindingsViewModel()
        ' Passes this instance so the alternatives view model can use this class's
        ' IAlternativesMessages implementation.
        _AlternativesViewModel = viewmodelsFactory.GetMeetingAlternativesViewModel(Me)
        _Mails = viewmodelsFactory.GetStoredMailsViewModel()
        _Posts = viewmodelsFactory.GetPostsConversationViewModel()

        _MeetingList = viewmodelsFactory.GetMeetingListViewModel()
        ' The handlers are attached only after _MeetingList and _ProtocolsViewModel are assigned.
        ' Attaching them earlier would dereference Nothing.
        AddHandler MeetingList.SelectedMeetingChanged, AddressOf HandleSelectedMeetingChanged
        AddHandler ProtocolsViewModel.PropertyChanged, AddressOf ProtocolsViewModel_PropertyChanged

        ' Called only after every sub view model property has been assigned, so sub view model
        ' handling sees them populated. Listeners are added after that.
        EnableHandleSubViewmodels()
        AddListeners()

        ' Runs last and receives Nothing when no services factory was supplied.
        LoadEnums(services?.GetEnumNamesService())
    End Sub

#End Region

#Region "Properties"

#Region "Participants"
    Private _moreDayMeeting As Boolean
    ''' <summary>
    ''' Defaults to False, so by default task selection is not limited to the selected participant.
    ''' </summary>
    Private _selectOnlyTasksOfSelectedParticipant As Boolean = False

    Private _participantStates As New List(Of NameValuePair(Of TerminTeilnahmeStatus))
    ''' <summary>
    ''' Uses the project's own ObservableCollection from Models.Common.Collections, not the
    ''' System.Collections.ObjectModel type, and it is created empty up front.
    ''' </summary>
    Private _participants As New Models.Common.Collections.ObservableCollection(Of Models.MeetingManagement.Participant)
    ''' <summary>
    ''' Declared as IEnumerable but starts as an empty List, so it can be enumerated before any
    ''' participants are loaded.
    ''' </summary>
    Private _employmentParticipants As IEnumerable(Of Models.MeetingManagement.Participant) = New List(Of Models.MeetingManagement.Participant)
    Private _selectedParticipant As Models.MeetingManagement.Participant

    Private _canAddParticipants As Boolean

    Private _selectEmploymentCommand As Employees.Command.ISelectEmploymentCommand
    Private _createExternalMeetingParticipantCommand As Commands.ICreateExternalMeetingParticipantCommand

    Private _selectCustomerContactPartnerCommand As ISelectCustomerContactPersonCommand

    ''' <summary>
    ''' used to create quickmessage to all participants
    ''' </summary>
    Private _createQuickmessageCommand As ViewModels.Messages.ICreateQuickmessageCommand

#End Region

#Region "Top"

    ''' <summary>
    ''' Declared with the SelectTopEventHandler delegate and raised with that signature when an
    ''' agenda top is selected.
    ''' </summary>
    Event SelectTop As SelectTopEventHandler

    Private _agendaStates As New List(Of NameValuePair(Of TerminAgendaStatus))

    ''' <summary>
    ''' The agenda tops start as an empty collection. _selectedTop, _isTopSelected and
    ''' _topParentName hold the current selection and its parent's name.
    ''' </summary>
    Private _tops As New Models.Common.Collections.ObservableCollection(Of Models.MeetingManagement.MeetingTop)
    Private _selectedTop As Models.MeetingManagement.MeetingTop

    Private _isTopSelected As Boolean
    Private _topParentName As String

    Private _selectAgendaParentTopCommand As Commands.ISelectAgendaParentTopCommand

#End Region

#Region "Protocols"

    Private _loadAllAgendaProtocols As Boolean

    Private _protocolLinkTyps As New List(Of NameValuePair(Of ProtokollLinkTypen))
    ''' <summary>
    ''' Starts at ProtokollLinkTypen.MeetingProtocol until changed, while the matching list of
    ''' choices starts empty.
    ''' </summary>
    Private _protocolLinkTyp As ProtokollLinkTypen = ProtokollLinkTypen.MeetingProtocol

    Private _loadAllProtocols As Boolean

#End Region

#Region "Meeting"

    ''' <summary>
    ''' The quick-meeting preset. The command fields after it are filled in the constructor from the
    ''' command factory, or stay Nothing without one.
    ''' </summary>
    Private _MeetingPreset As Models.MeetingManagement.QuickMeetingPreset
    Private _createMeetingCommand As Commands.ICreateMeetingCommand
    Private _duplicateMeetingCommand As Commands.IDuplicateMeetingCommand
    Private _selectCustomerCommand As ISelectCustomerCommand
    Private _selectCustomerAddressCommand As ISelectCustomerAddressCommand
    Private _selectCustomerProjectCommand As ISelectCustomerProjectCommand

    Private _selectCategoryGroupCommand As Common.Commands.ISelectCategoryGroupCommand

    Private _selectContextCommand As TaskManagement.ISelectContextCommand
    Private _selectProjectCommand As TaskManagement.ISelectProjectCommand
    Private _projects As List(Of TaskModels.TaskFolder)

    Private _selectTaskCommand As TaskManagement.ISelectTaskCommand

    Private _selectAgendaStateCommand As Commands.ISelectAgendaStateCommand

    Private _editCategoriesCommand As Common.IEditCategoriesCommand
    Private _editGroupsCommand As Common.IEditGroupsCommand
    Private _editTypesCommand As Common.IEditTypesCommand
    Private _editStatesCommand As Common.IEditStatesCommand
    Private _editPinsCommand As Pins.IEditPinsCommand
    Private _showFeedsCommand As Feeds.Commands.IShowLinkedFeedsCommand

    Private _printMeetingCommand As Commands.IPrintMeetingCommand
    Private _showAgendaDiagrammCommand As Commands.IShowAgendaDiagramCommand

    ''' <summary>
    ''' used to convert task to teamwork sprint
    ''' </summary>
    Private _selectSprintCommand As Solrotro.ISelectSprintCommand

    Private _createTaskCommand As Tasks.ICreateTaskCommand
    ''' <summary>
    ''' _linkTyp and _linkUID together identify a linked item, and _hasLinks flags whether links
    ''' exist.
    ''' </summary>
    Private _linkTyp As MeetingLinkTyps
    Private _linkUID As Guid
    Private _hasLinks As Boolean

    Private _getRtfTemplatesCommand As Common.Commands.IGetRtfTemplatesCommand

    ''' <summary>
    ''' Holds the id of the most recently requested meeting, kept alongside the _isLoading flag.
    ''' </summary>
    Private _lastRequestMeetingId As Guid
    Private _isLoading As Boolean

#End Region

#End Region

End Class

End Namespace
