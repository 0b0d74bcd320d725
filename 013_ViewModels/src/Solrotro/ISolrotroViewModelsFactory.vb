' Declares one factory that supplies the view models of the Solrotro area, one getter per screen
' or panel. It also extends the reservation book, rooms and mails factories, so a single
' implementation serves all four contracts. Most getters take no arguments. The others receive
' callbacks, identifiers or data component systems that the returned view model needs from its
' caller. Several of these are delegates rather than values, which leaves the implementation free
' to decide when to read them.
Imports ViewModels.MeetingManagement
Imports ViewModels.Notes
Imports ViewModels.Documents
Imports ViewModels.Feeds
Imports ViewModels.Solrotro.Tasks
Imports ViewModels.Rooms
Imports ViewModels.Common
Imports ViewModels.TimeAccounts
Imports ViewModels.TaskManagement
Imports ViewModels.Reservations.Viewmodels
Imports ViewModels.ReservationBook
Imports ViewModels.TreeLists
Imports ViewModels.Pins
Imports ViewModels.Remindings
Imports HumanResourcesEnums
Imports ViewModels.SimpleLists
Imports ViewModels.Roadmaps
Imports ViewModels.ServiceTrips
Imports ViewModels.Mails

Namespace Solrotro
    Public Interface ISolrotroViewModelsFactory
        Inherits ReservationBook.IReservationBookViewModelsFactory
        Inherits Rooms.IRoomsModuleViewmodelsFactory

        Inherits Mails.IMailsViewModelsFactory

        ''' <summary>
        ''' Read-only on the interface, so code holding only this factory can replace the options
        ''' solely through SetUserOptions.
        ''' </summary>
        ReadOnly Property UserOptions As SolrotroUserOptions

        Sub SetUserOptions(options As SolrotroUserOptions)

        Function GetNotesViewModel() As NotesViewModel
        Function GetMeetingsViewModel() As MeetingCenterViewModel
        ''' <summary>
        ''' The argument's type is nested inside the returned view model's class, so the caller must
        ''' supply an implementation of that view model's own interface.
        ''' </summary>
        Function GetMeetingAlternativesViewModel(messages As MeetingAlternativesViewModel.IAlternativesMessages) As MeetingAlternativesViewModel
        Function GetDocumentsViewModel() As DocumentsViewModel

        Function GetSolrotroFeedsViewModel() As SolrotroFeedsViewModel
        Function GetSolrotroMessagebusViewModel() As TeamWorkMessageBusViewModel

        Function GetMyDayViewModel() As MyDay.MyDayViewModel
        Function GetStartPageViewModel() As SolroTroStartPageViewModel

        Function GetUserSettingsViewModel() As Common.UserSettingsViewModel
        Function GetTaskBoardControllerViewModel() As Tasks.TaskBoardControllerViewModel
        Function GetSolrotroSprintsViewModel() As SolroTroSprintsViewModel
        Function GetSolrotroCustomerProjectsViewModel() As SolrotroCustomerProjectsViewModel
        Function GetSolrotroEmploymentTasksViewModel() As SolroTroEmploymentTasksViewModel
        Function GetSolrotroTeamsViewModel() As SolroTroTeamsViewModel
        ''' <summary>
        ''' getFilter returns a BoardTask predicate instead of being one, so the implementation
        ''' decides when to fetch the current filter. getSummaryInterval defaults to Nothing.
        ''' Because VB compiles optional defaults into each call site, changing a default requires
        ''' the callers to be rebuilt.
        ''' </summary>
        Function GetTaskBoardViewModel(getFilter As Func(Of Func(Of Models.Solrotro.Tasks.BoardTask, Boolean)), dispatcher As Services.IDispatcher, Optional getSummaryInterval As Func(Of Models.Common.DateSpan) = Nothing) As Tasks.TaskBoardViewModel
        Function GetSelectSmartViewsViewModel() As SelectSmartViewViewModel
        Function GetPinBoardViewModel() As PinBoardViewModel
        Function GetMeetingInfoPanelViewModel() As MeetingInfoPanelViewModel
        Function GetSimpleTaskEditViewModel() As SimpleTaskEditViewModel
        Function GetSimpleListViewModel() As SimpleListViewModel
        Function GetFeedsViewModel() As FeedsViewModel
        Function GetMeetingPollsViewModel() As MeetingPollsViewModel
        ''' <summary>
        ''' Both parameters are optional, so a call with no arguments passes False for
        ''' useCommandLateSave and Nothing for dataComponents.
        ''' </summary>
        Function GetFlatTaskEditViewModel(Optional useCommandLateSave As Boolean = False, Optional dataComponents As Models.TaskManagement.IFlatTaskDataComponentSystem = Nothing) As FlatTaskViewModel
        Function GetServiceTripsViewModel() As ServiceTrips.ServiceTripsViewModel
        Function GetRtfTemplatesViewModel() As Common.RtfTemplateViewModel

        Function GetProtocolsViewModel() As ProtocolsViewModel
        Function GetEditMetaDataViewModel() As EditMetaDataViewModel

        Function GetTreeListViewModel() As TreeLists.TreeListsViewModel

        Function GetRemindingsViewModel() As Remindings.RemindingsViewModel
        Function GetEditReservationsViewModel() As EditReservationsViewModel

        Function GetTaskListViewModel() As TaskListViewModel
        Function GetEditMyDataViewModel() As [Me].EditMyDataViewModel

        Function GetMeViewModel() As [Me].MeViewModel

        Function GetMyTimesViewModel() As [Me].MyTimesViewModel
        Function GetMyVacationsViewModel() As [Me].MyVacationsViewModel

        Function GetVersionInfoViewModel() As VersionInfoViewModel
        Function GetCompanyboardViewmodel() As Companyboard.CompanyboardViewModel
        Function GetCompanyboardDetailViewModel() As Companyboard.CompanyboardDetailViewModel

        Function GetApplyTeamdeskRightsViewModel() As Rights.ApplyTeamdeskRightsViewModel

        ''' <summary>
        ''' Unlike most getters here, both arguments are required: a NotificationLinkTyp paired with
        ''' a Guid.
        ''' </summary>
        Function GetCreateRemindingViewModel(linkType As NotificationLinkTyp, linkId As Guid) As CreateRemindingViewModel


        Function GetEditMailServerViewModel() As EditMailServerViewModel
        Function GetMeetingListViewModel() As MeetingListViewModel


        Function GetCalendarViewModel() As Calendar.CalendarViewModel

        Function GetLinkedRemindingsViewModel() As LinkedRemindingsViewModel

        Function GetEditTeamViewModel() As Organization.Teams.EditTeamViewModel

        Function GetEditFoldersViewModel() As TaskManagement.Folders.EditFoldersViewModel
        Function GetEditFolderMembersViewModel() As TaskManagement.Folders.EditFolderMembersViewModel

        Function GetVisibilitiesViewModel() As VisibilitiesViewModel

        Function GetSolrotroSearchViewModel() As SolrotroSearchViewModel

        Function GetEditNoteViewModel() As EditNoteViewModel

        ''' <summary>
        ''' getInterval is optional and is passed as a Func, so an implementation may re-read the
        ''' interval instead of fixing it at creation.
        ''' </summary>
        Function GetTaskSummariesViewModel(Optional getInterval As Func(Of Models.Common.DateSpan) = Nothing) As TaskManagement.Summaries.TaskSummariesViewModel

        Function GetTaskActionsViewModel() As TaskActionsViewModel

        Function GetEmploymentUseRequestsViewModel() As UseRequests.EmploymentUseRequestsViewModel

        ''' <summary>
        ''' The vote callback defaults to Nothing, so implementations have to cope with its absence.
        ''' </summary>
        Function GetUseRequestPostsConversationViewModel(Optional setVoteForUseRequest As Action(Of Integer, Models.UseRequests.UseRequestPost) = Nothing) As UseRequests.UseRequestPostsConversationViewModel

        ''' <summary>
        ''' The context-data type is nested in TeamBookingsViewModel. It is passed as a getter
        ''' rather than as a value.
        ''' </summary>
        Function GetTeamBookingsViewModel(getTeamContextData As Func(Of Solrotro.Cashbook.TeamBookingsViewModel.TeamBookingContextData)) As Solrotro.Cashbook.TeamBookingsViewModel

        ''' <summary>
        ''' Same pattern as the team bookings getter, with the context type nested in
        ''' ProjectBookingsViewModel.
        ''' </summary>
        Function GetProjectBookingsViewModel(getProjectContextData As Func(Of Solrotro.Cashbook.ProjectBookingsViewModel.ProjectBookingContextData)) As Solrotro.Cashbook.ProjectBookingsViewModel

        Function GetEditStatesViewModel() As Common.EditStatesViewModel

        Function GetEditTypesViewModel() As Common.EditTypesViewModel

        Function GetEditCategoriesViewModel() As EditCategoriesViewModel

        Function GetEditGroupsViewModel() As EditGroupsViewModel


        Function GetEventCheckInViewModel() As EventManagement.CheckIn.EventCheckInViewModel

        ''' <summary>
        ''' The data component system is required here, unlike the optional one of
        ''' GetFlatTaskEditViewModel.
        ''' </summary>
        Function GetRoadmapsViewModel(dataComponentSystem As Models.Roadmaps.IRoadmapsDataComponentSystem) As RoadmapsViewModel


        Function GetPostsConversationViewModel() As Posts.PostConversationViewModel


        ''' <summary>
        ''' The version number arrives as a Func(Of String), so the factory needs no knowledge of
        ''' where it comes from.
        ''' </summary>
        Function GetAdministrationViewModel(getVersionNumber As Func(Of String)) As Solrotro.Administration.AdministrationViewModel

        Function GetEditBaseTypesViewModel() As Solrotro.Administration.EditBaseTypesViewModel

        Function GetEditCategoryGroupsViewModel() As Solrotro.Administration.EditCategoryGroupViewModel


        Function GetRoomsViewModel() As Rooms.RoomsViewModel


        Function GetEditBasefolder() As Administration.EditBasefoldersViewModel
    End Interface


End Namespace
