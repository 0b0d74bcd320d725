' Gathers the application's data access behind one interface. It inherits IRepository and several
' feature unit-of-work interfaces, then exposes each further repository as a read-only property,
' so a caller holding one ISolrotroUnitOfWork reaches every area through it. The Imports let
' unqualified repository types below, such as IMeetingsRepository or IBaseFoldersRepository,
' resolve without a namespace prefix. ITreeListUnitOfWork also derives from IRepository, so that
' interface arrives twice. VB merges repeated base interfaces into one set of members, so an
' implementation provides them once.
Imports Models.Appointments
Imports Models.CustomerManagement
Imports Models.Documents
Imports Models.Employments
Imports Models.Events
Imports Models.Feeds
Imports Models.Worktimes
Namespace Solrotro
''' <summary>
''' A property declared here with the same name as an inherited member, such as Employments from
''' ITreeListUnitOfWork, shadows it when reached through this interface. An implementing class still
''' has to provide both members, and may map them to one object.
''' </summary>
Public Interface ISolrotroUnitOfWork
    Inherits IRepository
    Inherits Models.TreeLists.ITreeListUnitOfWork
    Inherits Models.MeetingManagement.IMeetingsUnitOfWork
    Inherits Models.TaskManagement.ITaskUnitOfWork
    Inherits Models.ReservationBook.IReservationBookUnitOfWork
    Inherits Models.Rooms.IRoomsUnitOfWork
    Inherits Models.Mails.IMailsUnitOfWork
    Inherits Models.Cashbook.IBookingsUnitOfWork
    Inherits Models.Plans.IPlansUnitOfWork
#Region "UnitOfWork-Repositories"
    ''' <summary>
    ''' Bucket, Documents, Pins and SimpleList return nested unit-of-work interfaces rather than
    ''' single repositories, so the next step is found in their own members.
    ''' </summary>
    ReadOnly Property Bucket As Models.ScrumBuckets.IScrumBucketUnitOfWork
    ReadOnly Property Categorys As Models.Common.ICategoriesRepository
    ReadOnly Property Customer As Models.CustomerManagement.ICustomersRepository
    ReadOnly Property CustomerProjectMember As ICustomerProjectMemberRepository
    ReadOnly Property CustomerProjects As Models.CustomerManagement.ICustomerProjectRepository
    ReadOnly Property CustomerProjectTasks As ICustomerProjectTasksRepository
    ReadOnly Property Documents As Models.Documents.IDocumentsUnitOfWork
    ''' <summary>
    ''' Uses the Feeds type. IWishesUnitOfWork and ITimesUnitOfWork expose Wishes and Employees
    ''' types under this same name, so code moved between unit-of-work interfaces keeps the name but
    ''' gets a different repository.
    ''' </summary>
    ReadOnly Property Employments As Models.Feeds.IEmploymentsRepository
    ReadOnly Property Feeds As Models.Feeds.IFeedsRepository
    ReadOnly Property FeedStickers As Models.Feeds.IFeedStickersRepository
    ReadOnly Property Groups As Models.Common.IGroupsRepository
    ReadOnly Property SolrotroMeetings As IMeetingsRepository
    ReadOnly Property MeetingAlternatives As Models.MeetingManagement.IMeetingAlternativesRepository
    ReadOnly Property MeetingAlternativesVotingsRepository As Models.MeetingManagement.IAlternativeVotingsRepository
    ReadOnly Property MyDayAppointment As IMyDayAppointmentRepository
    ReadOnly Property Notes As Models.Notes.INotesRepository
    ReadOnly Property Notifications As Models.Notifications.INotificationRepository
    ReadOnly Property Pins As Models.Pins.IPinUnitOfWork
    ReadOnly Property ReadMarks As Models.Common.IReadMarksRepository
    ReadOnly Property Receivers As Models.Common.IReceiversRepository
    ReadOnly Property States As Models.Common.IStatesRepository
    ReadOnly Property Stickers As Models.Common.IStickersRepository
    ReadOnly Property Tasks As Models.TaskManagement.ITasksRepository
    ReadOnly Property ListTasks As Models.TaskManagement.IListTaskRepository
    ReadOnly Property TaskContext As Models.TaskManagement.ITaskContextsRepository
    ReadOnly Property TaskFolders As Models.TaskManagement.ITaskFoldersRepository
    ReadOnly Property TaskFolderMembers As Models.TaskManagement.ITaskFoldersMembersRepository
    ReadOnly Property TaskHistoryEntries As Models.TaskManagement.ITaskHistoryEntriesRepository
    ReadOnly Property Sprints As Models.TaskManagement.ISprintsRepository
    ReadOnly Property SprintParticipants As Models.TaskManagement.ISprintParticipantsRepository
    ''' <summary>
    ''' Typs returns the same ITypesRepository type that ITreeListUnitOfWork exposes as Types, so
    ''' two member names lead to the same kind of repository.
    ''' </summary>
    ReadOnly Property Typs As Models.Common.ITypesRepository
    ReadOnly Property MeetingParticipations As IEmploymentMeetingsRepository
    ReadOnly Property SettingsUnitOfWork As Models.Common.ISettingsRepository
    ReadOnly Property TaskBoardRepository As Solrotro.Tasks.ITaskBoardRepository
    ReadOnly Property ViewsRepository As Models.Common.IViewsRepository
#End Region


    ''' <summary>
    ''' Absences, Businesses and Departments use the repository types that IWorktimesUnitOfWork also
    ''' exposes, although this interface does not inherit that one.
    ''' </summary>
    ReadOnly Property Absences As Models.Employees.IAbsencesRepository
    ReadOnly Property Remindings As Models.Remindings.IRemindingsRepository
    ReadOnly Property ReservationBook As Models.ReservationBook.IReservationBookRepository
    ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository
    ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository
    ReadOnly Property UseRequests As Models.UseRequests.IUseRequestsRepository
    ReadOnly Property Teams As Models.Organization.ITeamsRepository
    ReadOnly Property Holidays As Models.Common.IHolidaysRepository
    ReadOnly Property SpecialDays As Models.Common.ISpecialDaysRepository


    ReadOnly Property SimpleList As Models.SimpleList.ISimpleListUnitOfWork
    ReadOnly Property EditEmployee As Models.EmployeesAdministration.Employee.IEmployeeRepository
    ReadOnly Property EditEmployeeAddresses As Models.EmployeesAdministration.Employee.IAddressRepository
    ReadOnly Property EditEmployeeContacts As Models.EmployeesAdministration.Employee.IContactRepository
    ReadOnly Property EmployeeTimesSummaries As Models.Employees.IEmployeeTimeSummariesRepository
    ReadOnly Property Worktimes As Models.Employees.IWorktimesRepository
    ReadOnly Property RequiredTimes As Models.Employees.IRequiredTimesRepository
    ReadOnly Property Companyboard As Solrotro.Companyboard.ICompanyboardRepository
    ReadOnly Property EmploymentRights As Models.EmploymentRights.IEmploymentRightsRepository
    ReadOnly Property TeamMembers As Models.Organization.ITeamMemberRepository
    ReadOnly Property Visibilities As Models.Common.IVisibilitiesRepository
    ReadOnly Property TaskSummaries As Models.TaskManagement.ITaskSummariesRepository
    ReadOnly Property Basefolders As IBaseFoldersRepository
End Interface
End Namespace
