' Builds one screen-level view model for an event out of many section view models, all created in
' the constructor from the same repository, data components, services and command factories. Each
' section's PropertyChanged feeds back here, so IsBusy and HasChanges for the whole screen are
' recomputed as ORs over the sections. Sections are wired lazily: an Initialize method loads a
' section's metadata, subscribes it to EventDetails' selection and template events, and then
' pushes the currently selected event to it once. Saving commits the repository and the data
' components together and then clears every section's HasChanges flag. An optional message client
' can choose which event EventDetails loads.
Imports Models.Common
Imports Models.Events
Imports Models.Reports
Imports Models.TaskManagement
Imports ViewModels.EventManagement
Imports ViewModels.Posts
Imports ViewModels.Reports
Imports ViewModels.Services
Imports ViewModels.TreeLists
Namespace EventManagement


Partial Public Class EventViewModel
	Inherits ViewModelBase
	Implements IDisposable


#Region "Fields"

	''' <summary>
	''' Set by Dispose(Boolean) after its first run, so the message client is disposed at most once.
	''' </summary>
	Private disposedValue As Boolean
	''' <summary>
	''' Held only when it is passed to the constructor. It is disposed and cleared in Dispose, and
	''' it is handed to EventDetails after a successful save.
	''' </summary>
	Private _messageClient As IEventMessagesClient


#Region "Initialization States"

	''' <summary>
	''' Guards for the Initialize methods that subscribe handlers. Each is set before the first
	''' Await, so a second call, even one made while the first is still loading, returns at once
	''' instead of adding the same handlers twice.
	''' </summary>
	Private _isAgendaInitialized As Boolean = False
	Private _areBookingsInitialized As Boolean = False
	Private _areDemandsInitialized As Boolean = False
	Private _membersInitialized As Boolean
	''' <summary>
	''' These three are switches read by HandleSelectedEventChanged, not guards. Once the matching
	''' Initialize method has run, every later event selection reloads notes, documents or lists for
	''' the new event.
	''' </summary>
	Private _loadNotes As Boolean = False
	Private _loadDocuments As Boolean = False
	Private _loadLists As Boolean = False

#End Region ' Initialization States


#End Region ' Fields


#Region "Constructors"

	''' <summary>
	''' The argument checks cover repository, services, commands and commandComponents.
	''' messageClient may be Nothing.
	''' </summary>
	Public Sub New(
								repository As IEventsUnitOfWork,
								dataComponents As IEventsDataComponentSystem,
								services As ViewModels.Services.IServicesFactory,
								commands As IEventModuleCommandsFactory,
								commandComponents As CommandComponentSystem,
								Optional messageClient As EventManagement.IEventMessagesClient = Nothing)

		If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
		If services Is Nothing Then Throw New ArgumentNullException(NameOf(services))
		If commands Is Nothing Then Throw New ArgumentNullException(NameOf(commands))
		If commandComponents Is Nothing Then Throw New ArgumentNullException(NameOf(commandComponents))

		' The fields are assigned before any section is created, because CreateDocumentsViewModel
		' reads _services and CreateNotesViewModel reads _commands instead of their parameters.
		Me._repository = repository
		Me._dataComponentes = dataComponents
		Me._services = services
		Me._commands = commands

		' Guid.Empty is used when the services factory has no environment provider. The resulting
		' id is passed to the Notes and Tasks sections.
		Dim userEmploymentId As Guid = If(Me._services.GetEnvironmentProvider()?.GetUserEmploymentId(), Guid.Empty)

		Me._Agenda = Me.CreateAgendaViewModel(repository, services, commands)
		Me._Bookings = Me.CreateBookingsViewModel(repository, services, commands)
		' Demands, Rooms and Wishes get a lambda for the selected event rather than a value. This
		' lets them be built before EventDetails exists, because the lambda reads EventDetails
		' only when it is called.
		Me._Demands = Me.CreateDemandsViewModel(repository, services, commands, messageClient)
		Me._Documents = Me.CreateDocumentsViewModel(dataComponents, userEmploymentId, services, commandComponents)
		Me._Editors = Me.CreateEditorsViewModel(repository, services, commands)
		Me._EditTask = Me.CreateEditTaskViewModel(dataComponents, services, commandComponents)
		Me._EventDetails = Me.CreateEventDetailsViewModel(repository, services, commands)
		Me._Functions = Me.CreateFunctionsViewModel(repository, services, commands)
		Me._Locations = Me.CreateLocationsViewModel(repository, services, commands)
		Me._Members = Me.CreateMembersViewModel(repository, services, commands)
		Me._Notes = Me.CreateNotesViewModel(dataComponents, userEmploymentId, services, commandComponents)
		Me._Rooms = Me.CreateRoomsViewModel(repository, services, commands)
		Me._Rtf = Me.CreateRtfViewModel(services, commands)
		' Tasks must be created after Editors. It receives Me.Editors and captures it in a lambda
		' that returns the editor selected at the moment of each call.
		Me._Tasks = Me.CreateTasksViewModel(repository, userEmploymentId, services, commands, Me.Editors)
		Me._TreeLists = Me.CreateTreeListsViewModel(dataComponents, services, commandComponents)
		Me._Wishes = Me.CreateWishesViewModel(repository, services, commands, messageClient)
		Me._Posts = Me.CreatePostsViewModel(dataComponents, services, commands)

		' Without a message client, EventDetails changes its event only through direct calls. With
		' one, each SelectedEventChanged message loads that event via OnSelectedEventChanged.
		If messageClient IsNot Nothing Then
			Me._messageClient = messageClient
			AddHandler messageClient.SelectedEventChanged, AddressOf Me.OnSelectedEventChanged
		End If

	End Sub


#Region "Create Subviewmodels"

	''' <summary>
	''' The Create functions share one pattern: construct the section, attach the PropertyChanged
	''' handler that matches it, and return it for the constructor to store.
	''' </summary>
	Private Function CreateAgendaViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As AgendaViewModel

		Dim viewmodel As New AgendaViewModel(repository, services, commands)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateBookingsViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As BookingsViewModel

		Dim viewmodel As New BookingsViewModel(repository, services, commands)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateDemandsViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory,
		messageClient As IEventMessagesClient) As DemandsViewModel

		Dim viewmodel As New DemandsViewModel(repository, services, commands, Function() Me.EventDetails.SelectedEvent, messageClient)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateDocumentsViewModel(
		dataComponents As IEventsDataComponentSystem,
		userEmploymentId As Guid,
		services As IServicesFactory,
		commands As CommandComponentSystem) As ViewModels.Documents.DocumentsViewModel

		Dim env = Me._services.GetEnvironmentProvider()
		Dim programId = env?.GetProgramId()
		Dim visibilityLevel = env?.GetVisibilityLevel()
		Dim viewmodel As New Documents.DocumentsViewModel(
			dataComponents,
			services,
			commands)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateEditorsViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As EditorsViewModel

		Dim viewmodel As New EditorsViewModel(
			repository,
			services.GetExceptionHandler(),
			services.GetLocalizationService(),
			commands.GetSelectEmploymentCommand(),
			services.GetEnumNamesService())
		' Editors gets its own handler because a change of SelectedEditor must refilter the task
		' list.
		AddHandler viewmodel.PropertyChanged, AddressOf Me.Editors_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateEditTaskViewModel(
		dataComponents As IEventsDataComponentSystem,
		services As ViewModels.Services.IServicesFactory,
			commands As CommandComponentSystem) As ViewModels.TaskManagement.FlatTaskViewModel

		Dim viewmodel As New ViewModels.TaskManagement.FlatTaskViewModel(dataComponents,
				services,
				commands,
				False)
		' EditTask shares the Tasks handler, so its IsBusy and HasChanges changes reach the screen
		' the same way. A SelectedTask notification always reloads EditTask from Me.Tasks,
		' whichever section sent it.
		AddHandler viewmodel.PropertyChanged, AddressOf Me.Tasks_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateEventDetailsViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As EditEventViewModel

		Dim viewmodel As New EditEventViewModel(repository, commands, services)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateFunctionsViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As FunctionsViewModel

		Dim viewmodel As New FunctionsViewModel(repository, services, commands)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateLocationsViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As LocationAssignmentsViewModel

		Dim viewmodel As New LocationAssignmentsViewModel(repository, services, commands)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateMembersViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As EventMemberViewModel

		Dim viewmodel As New EventMemberViewModel(repository, services, commands)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateNotesViewModel(
		dataComponents As IEventsDataComponentSystem,
		userEmploymentId As Guid,
		services As IServicesFactory,
		commands As CommandComponentSystem) As Notes.NotesViewModel

		' The notes take the event module's note and RTF commands, as the other notes lists do.
		Dim viewmodel As New Notes.NotesViewModel(dataComponents.Notes, userEmploymentId, services.GetExceptionHandler(),
			Me._commands.GetCreateNoteCommand(), services.GetEnumNamesService(), Me._commands.GetEditRtfCommand(), Me._commands.GetLoadRtfCommand(),
			Me._commands.GetSaveRtfCommand(), Me._commands.GetGetRtfTemplatesCommand(), Me._commands.GetEditNoteCommand(), Me._commands.GetPrintNoteCommand(),
			services.GetLocalizationService(), Me._commands.GetSelectParentNoteCommand(), Me._commands.GetGetEmployeeCommand(), Me._commands.GetSwitchNoteLinkCommand())
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateRoomsViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As EventRoomsViewModel

		Dim viewmodel As New EventRoomsViewModel(repository, services, commands, Function() Me.EventDetails.SelectedEvent)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateRtfViewModel(
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As Common.RtfTemplateViewModel

		Dim viewmodel As New Common.RtfTemplateViewModel(
				services.GetExceptionHandler(),
				services.GetLocalizationService(),
				commands.GetGetRtfTemplatesCommand(),
				commands.GetSaveRtfCommand(),
				commands.GetLoadRtfCommand(),
				commands.GetEditRtfCommand())

		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateTasksViewModel(
		repository As IEventsUnitOfWork,
		userEmploymentId As Guid,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory,
		editorsViewModel As EditorsViewModel) As EventTasksViewModel

		Dim viewmodel As New EventTasksViewModel(repository,
			userEmploymentId,
			services,
			commands.GetCreateTaskCommand(),
			commands.GetEditTaskCommand(),
			commands.GetCreateActionCommand(),
			commands.GetEditActionCommand(),
			commands.GetCreateViewCommand(),
			Function() editorsViewModel.SelectedEditor)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.Tasks_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateTreeListsViewModel(
		dataComponents As IEventsDataComponentSystem,
		services As IServicesFactory,
		commands As CommandComponentSystem) As TreeListsViewModel

		Dim viewmodel As New TreeListsViewModel(
			dataComponents,
			services,
			commands)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreateWishesViewModel(
		repository As IEventsUnitOfWork,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory,
		messagesClient As IEventMessagesClient) As EventWishesViewModel

		Dim viewmodel As New EventWishesViewModel(repository, services, commands, messagesClient, Function() Me.EventDetails.SelectedEvent)
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged
		Return viewmodel
	End Function

	Private Function CreatePostsViewModel(
		dataComponents As IEventsDataComponentSystem,
		services As IServicesFactory,
		commands As IEventModuleCommandsFactory) As PostConversationViewModel

		' Posts receives only the posts data component and the push-notification command. It is
		' filled later by LoadDemandPosts, not by an event selection.
		Dim viewmodel As New PostConversationViewModel(dataComponents.Posts, services, commands.GetPushNotificationCommand())
		AddHandler viewmodel.PropertyChanged, AddressOf Me.ViewModelBase_PropertyChanged

		Return viewmodel

	End Function

#End Region ' Create Subviewmodels


#Region "PropertyChanged Handling"

	''' <summary>
	''' Most sections use this handler, which ignores every property other than IsBusy and
	''' HasChanges. Both values are recomputed from all sections rather than taken from the sender,
	''' so the sender argument is not needed.
	''' </summary>
	Private Sub ViewModelBase_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

		Select Case e.PropertyName
			Case NameOf(ViewModelBase.IsBusy)
				Me.IsBusyChanged()
			Case NameOf(ViewModelBase.HasChanges)
				Me.HasChangesChanged()
		End Select

	End Sub

	Private Sub Editors_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

		Select Case e.PropertyName
			Case NameOf(ViewModelBase.IsBusy)
				Me.IsBusyChanged()
			Case NameOf(ViewModelBase.HasChanges)
				Me.HasChangesChanged()
			Case NameOf(EditorsViewModel.SelectedEditor)
				' The current ShowOnlyTasksOfSelectedEditor setting is reapplied. When it is on,
				' the task list follows the new editor, which the filter reads through the lambda
				' passed in CreateTasksViewModel.
				Me.Tasks.SetEditorFilter(Me.Tasks.ShowOnlyTasksOfSelectedEditor)
		End Select

	End Sub

	''' <summary>
	''' Because this is an Async Sub, control returns to the raiser at the first Await, so the
	''' raiser does not wait for the task to load.
	''' </summary>
	Private Async Sub Tasks_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)

		Select Case e.PropertyName
			Case NameOf(ViewModelBase.IsBusy)
				Me.IsBusyChanged()
			Case NameOf(ViewModelBase.HasChanges)
				Me.HasChangesChanged()
			Case NameOf(EventTasksViewModel.SelectedTask)
				' With no task selected, Guid.Empty is passed, so EditTask is asked to load an
				' empty id rather than being left on the previous task.
				Await Me.EditTask.LoadTaskAsync(If(Me.Tasks.SelectedTask?.TaskUID, Guid.Empty))
		End Select

	End Sub

	''' <summary>
	''' The screen is busy while any listed section is busy. For example, Notes loading alone makes
	''' IsBusy True, and it turns False only when the last busy section finishes and reports. Posts
	''' is not part of this check.
	''' </summary>
	Private Sub IsBusyChanged()

		Me.IsBusy = Me.Agenda.IsBusy OrElse
					Me.Bookings.IsBusy OrElse
					Me.Editors.IsBusy OrElse
					Me.EventDetails.IsBusy OrElse
					Me.Tasks.IsBusy OrElse
					Me.Rtf.IsBusy OrElse
					Me.Members.IsBusy OrElse
					Me.Locations.IsBusy OrElse
					Me.Notes.IsBusy OrElse
					Me.Documents.IsBusy OrElse
					Me.EditTask.IsBusy OrElse
					Me.Rooms.IsBusy OrElse
					Me.Demands.IsBusy OrElse
					Me.Wishes.IsBusy OrElse
					Me.Functions.IsBusy OrElse
					Me.TreeLists.IsBusy

	End Sub

	''' <summary>
	''' Unsaved changes use the same OR pattern. Rtf and Posts are not consulted, so their flags
	''' never mark the screen as changed.
	''' </summary>
	Private Sub HasChangesChanged()

		Me.HasChanges = Me.Agenda.HasChanges OrElse
										Me.Bookings.HasChanges OrElse
										Me.Editors.HasChanges OrElse
										Me.EventDetails.HasChanges OrElse
										Me.Tasks.HasChanges OrElse
										Me.Members.HasChanges OrElse
										Me.Locations.HasChanges OrElse
										Me.Notes.HasChanges OrElse
										Me.Documents.HasChanges OrElse
										Me.EditTask.HasChanges OrElse
										Me.Rooms.HasChanges OrElse
										Me.Wishes.HasChanges OrElse
										Me.Demands.HasChanges OrElse
										Me.Functions.HasChanges OrElse
										Me.TreeLists.HasChanges

	End Sub

#End Region ' PropertyChanged Handling

	Private _commands As IEventModuleCommandsFactory

	''' <summary>
	''' Recomputed from the command factory on every read. It is False when no print command is
	''' registered or the factory is Nothing.
	''' </summary>
	Public ReadOnly Property CanPrint As Boolean
		Get
			Return (Me._commands?.GetPrintReportCommand() IsNot Nothing)
		End Get
	End Property

	Public Sub Print()

		' Nothing is printed without a selected event, and the same holds when EventDetails is
		' Nothing.
		If Not (Me.EventDetails?.IsEventSelected()).GetValueOrDefault() Then Return
		Dim printCommand = Me._commands.GetPrintReportCommand()
		' The colon keeps Return inside the single-line If. The error is reported and the method
		' leaves only when the command is missing.
		If printCommand Is Nothing Then Me._services?.GetExceptionHandler()?.HandleException(Me._services?.GetLocalizationService()?.CommandNotSet) : Return

		Dim visibilities As IEnumerable(Of Guid)
		Dim departments As IEnumerable(Of Guid)
		' A set preparation start widens the report range. If EventPreparationStart holds a date,
		' that date is used; otherwise the plain EventStart is used. The end is chosen the same
		' way.
		Dim eventStart As Date = If(Me.EventDetails.EventPreparationStart, Me.EventDetails.EventStart)
		Dim eventEnd As Date = If(Me.EventDetails.EventPreparationEnd, Me.EventDetails.EventEnd)
		Dim visibilityCommand = Me._commands?.GetGetVisibilitiesIdsCommand()

		' A registered visibility command turns the visibilities into both id lists in one call.
		' Otherwise the factory and department ids are projected straight from the entries, one id
		' of each per entry.
		If visibilityCommand IsNot Nothing Then
			Dim tuple = visibilityCommand.GetIds(Me.EventDetails.Visibilities)
			visibilities = tuple.Item1
			departments = tuple.Item2
		Else
			visibilities = Me.EventDetails.Visibilities.Select(Function(s) s.FactoryUID)
			departments = Me.EventDetails.Visibilities.Select(Function(s) s.DepartmentUID)
		End If

		' The selected task's id narrows the report filter when a task is selected. Otherwise it
		' is Nothing.
		printCommand.PrintReport(ReportFilterPreset.CreateEventReportFilterPreset(Me.EventDetails.SelectedEvent.EventUID, eventStart, eventEnd, visibilities, departments, Me.Tasks?.SelectedTask?.TaskUID), True)

	End Sub

#End Region ' Constructors

#Region "IDisposable Support"

	''' <summary>
	''' Only the message client is released here. The sections and their handlers are left as they
	''' are.
	''' </summary>
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not disposedValue Then
			If disposing Then
				If Me._messageClient IsNot Nothing Then
					Me._messageClient.Dispose()
					Me._messageClient = Nothing
				End If
			End If
		End If
		disposedValue = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
	End Sub

#End Region ' IDisposable Support

#Region "Subviewmodels"

	''' <summary>
	''' These properties expose the instances made in the constructor. They have no setters, so the
	''' same objects stay in place for the life of this view model.
	''' </summary>
	Private _Agenda As AgendaViewModel
	Public ReadOnly Property Agenda As AgendaViewModel
		Get
			Return Me._Agenda
		End Get
	End Property

	Private _Bookings As BookingsViewModel
	Public ReadOnly Property Bookings As BookingsViewModel
		Get
			Return Me._Bookings
		End Get
	End Property

	Private _Demands As DemandsViewModel
	Public ReadOnly Property Demands As DemandsViewModel
		Get
			Return Me._Demands
		End Get
	End Property

	Private _Documents As ViewModels.Documents.DocumentsViewModel
	Public ReadOnly Property Documents As Documents.DocumentsViewModel
		Get
			Return Me._Documents
		End Get
	End Property

	Private _Editors As EditorsViewModel
	Public ReadOnly Property Editors As EditorsViewModel
		Get
			Return Me._Editors
		End Get
	End Property

	Private _EditTask As ViewModels.TaskManagement.FlatTaskViewModel
	Public ReadOnly Property EditTask As ViewModels.TaskManagement.FlatTaskViewModel
		Get
			Return Me._EditTask
		End Get
	End Property

	Private _EventDetails As EditEventViewModel
	Public ReadOnly Property EventDetails As EditEventViewModel
		Get
			Return Me._EventDetails
		End Get
	End Property

	Private _Functions As FunctionsViewModel
	Public ReadOnly Property Functions As FunctionsViewModel
		Get
			Return Me._Functions
		End Get
	End Property

	Private _Locations As LocationAssignmentsViewModel
	Public ReadOnly Property Locations As LocationAssignmentsViewModel
		Get
			Return Me._Locations
		End Get
	End Property

	Private _Members As EventMemberViewModel
	Public ReadOnly Property Members As EventMemberViewModel
		Get
			Return Me._Members
		End Get
	End Property

	Private _Notes As ViewModels.Notes.NotesViewModel
	Public ReadOnly Property Notes As Notes.NotesViewModel
		Get
			Return Me._Notes
		End Get
	End Property

	Private _Rooms As EventRoomsViewModel
	Public ReadOnly Property Rooms As EventRoomsViewModel
		Get
			Return Me._Rooms
		End Get
	End Property

	Private _Rtf As Common.RtfTemplateViewModel
	Public ReadOnly Property Rtf As Common.RtfTemplateViewModel
		Get
			Return Me._Rtf
		End Get
	End Property

	Private _Tasks As EventTasksViewModel
	Public ReadOnly Property Tasks As EventTasksViewModel
		Get
			Return Me._Tasks
		End Get
	End Property

	Private _TreeLists As TreeListsViewModel
	Public ReadOnly Property TreeLists As TreeListsViewModel
		Get
			Return Me._TreeLists
		End Get
	End Property

	Private _Wishes As EventWishesViewModel
	Public ReadOnly Property Wishes As EventWishesViewModel
		Get
			Return Me._Wishes
		End Get
	End Property

	Private _Posts As PostConversationViewModel
	Public ReadOnly Property Posts As PostConversationViewModel
		Get
			Return Me._Posts
		End Get
	End Property

#End Region ' Subviewmodels


#Region "Further Components"

	''' <summary>
	''' _dataComponentes and _repository are both committed by SaveChangesAsync, the repository
	''' first.
	''' </summary>
	Private _dataComponentes As IEventsDataComponentSystem
	Private _repository As IEventsUnitOfWork
	Private _services As ViewModels.Services.IServicesFactory

#End Region ' Further Components


#Region "Initialize Subviewmodels"

	''' <summary>
	''' Metadata is loaded before the handlers are bound. The current event is then pushed once, so
	''' the agenda shows it without waiting for the next selection change.
	''' </summary>
	Public Async Function InitializeAgendaAsync() As Task

		If Me._isAgendaInitialized Then Return
		Me._isAgendaInitialized = True

		Await Me.Agenda.LoadMetadataAsync()

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Agenda.HandleSelectedEventChanged
		AddHandler Me.EventDetails.CopiedFromTemplate, AddressOf Me.Agenda.HandleCopiedFromTemplate

		' and set values
		Me.Agenda.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)

	End Function

	Public Async Function InitializeBookingsAsync() As Task

		If Me._areBookingsInitialized Then Return
		Me._areBookingsInitialized = True

		Await Me.Bookings.LoadMetadataAsync()

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Bookings.HandleSelectedEventChanged

		' and set values
		Me.Bookings.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)

	End Function

	''' <summary>
	''' Besides selection changes and template copies, a guest-count change triggers
	''' CreateSummaries. The demand selection also drives the posts view through
	''' HandleSelectedDemandChanged.
	''' </summary>
	Public Async Function InitializeDemandsAsync() As Task

		If Me._areDemandsInitialized Then Return
		Me._areDemandsInitialized = True

		Await Me.Demands.LoadMetadataAsync()

		'' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Demands.HandleSelectedEventChanged
		AddHandler Me.EventDetails.CopiedFromTemplate, AddressOf Me.Demands.HandleCopiedFromTemplate
		AddHandler Me.EventDetails.NumberOfGuestsChanged, AddressOf Me.Demands.CreateSummaries
		AddHandler Me.Demands.SelectedDemandChanged, AddressOf Me.HandleSelectedDemandChanged

		'' and set values
		Me.Demands.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)


	End Function

	''' <summary>
	''' An Async Sub so it can serve as an event handler. The event's raiser does not wait for the
	''' posts to load.
	''' </summary>
	Private Async Sub HandleSelectedDemandChanged(demand As Models.Events.Demand)
		Await Me.LoadDemandPosts(demand)
	End Sub

	Private Async Function LoadDemandPosts(demand As Models.Events.Demand) As Task

		If Me.Posts Is Nothing Then Return

		' The employment id is Nothing when the services factory or the environment provider is
		' missing.
		Dim userEmploymentId = Me._services?.GetEnvironmentProvider()?.GetUserEmploymentId()
		' Posts are cleared when there is no demand, no employment id, or a demand without a
		' PlanId. For example, selecting a demand whose PlanId is Nothing empties the list instead
		' of keeping the previous demand's posts.
		If demand Is Nothing OrElse userEmploymentId Is Nothing OrElse demand.PlanId Is Nothing Then Me.Posts.ClearPosts() : Return

		Await Me.Posts.LoadPostsAsync(Models.Posts.PostLinkType.TourPlan, demand.PlanId.Value, userEmploymentId.Value)

	End Function

	''' <summary>
	''' The reload switch is set first, then documents are loaded for the current event. With no
	''' selected event, the id passed is Nothing. There is no guard, so each call loads again.
	''' </summary>
	Public Async Function InitializeDocumentsAsync() As Task
		Me._loadDocuments = True

		Await Me.Documents.LoadDocumentsAsync(HumanResourcesEnums.AnhangLinkTypen.Event, Me.EventDetails.SelectedEvent?.EventUID)

	End Function

	''' <summary>
	''' Only this method subscribes HandleSelectedEventChanged. The notes, documents and lists
	''' reloads follow selection changes only after it has run.
	''' </summary>
	Public Async Function InitializeEventDetailsAsync() As Task

		Await Me.EventDetails.LoadMetadataAsync()

		Await Me.Rtf.InitializeAsync()

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.HandleSelectedEventChanged

		'set initial values are already set when loading the event because this enable to load more viewmodels and use their initial values

	End Function

	''' <summary>
	''' The handlers are bound before the task metadata loads, so a selection change during that
	''' load already reaches Tasks and Editors.
	''' </summary>
	Public Async Function InitializeEditorsAsync() As Task

		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Tasks.HandleSelectedEventChanged
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Editors.HandleSelectedEventChanged
		AddHandler Me.EventDetails.CopiedFromTemplate, AddressOf Me.Editors.HandleCopiedFromTemplate

		Await Me.Tasks.LoadMetadataAsync()

		Me.Tasks.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)
		Me.Editors.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)

	End Function

	''' <summary>
	''' EditTask is initialized first and then shows the task already selected in Tasks, if there is
	''' one. Later selections arrive through Tasks_PropertyChanged.
	''' </summary>
	Public Async Function InitializeEditTaskAsync() As Task

		Await Me.EditTask.InitializeAsync()

		If Me.Tasks.SelectedTask IsNot Nothing Then
			Await Me.EditTask.LoadTaskAsync(Me.Tasks.SelectedTask.TaskUID)
		End If

	End Function

	Public Async Function InitializeFunctionsAsync() As Task

		' Functions depend on the agenda being initialized. The agenda guard makes this call do
		' nothing when the agenda was already set up.
		Await Me.InitializeAgendaAsync()

		Await Me.Functions.LoadMetadataAsync()

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Functions.HandleSelectedEventChanged
		AddHandler Me.EventDetails.CopiedFromTemplate, AddressOf Me.Functions.HandleCopiedFromTemplate

		'and set values
		Me.Functions.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)

	End Function

	Public Async Function InitializeLocationsAsync() As Task

		Await Me.Locations.LoadMetadataAsync()

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Locations.HandleSelectedEventChanged

		'and set values
		Me.Locations.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)

	End Function

	Public Async Function InitializeNotesAsync() As Task

		Me._loadNotes = True
		Await Me.Notes.LoadNotesAsync(HumanResourcesEnums.NotizenLinkTypen.Event, Me.EventDetails.SelectedEvent?.EventUID)

	End Function

	Public Async Function InitializeListsAsync() As Task

		Me._loadLists = True
		Await Me.TreeLists.LoadListsAsync(HumanResourcesEnums.TreeListLinkTyp.Event, Me.EventDetails.SelectedEvent?.EventUID)

	End Function

	Public Async Function InitializeRooms() As Task

		Await Me.Rooms.LoadMetadataAsync()

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Rooms.HandleSelectedEventChanged

		'and set values
		Me.Rooms.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)

	End Function

	''' <summary>
	''' Unlike the other guarded sections, Members subscribes before its metadata loads, so event
	''' changes during the load already reach it.
	''' </summary>
	Public Async Function InitializeMembersAsync() As Task

		If Me._membersInitialized Then Return
		Me._membersInitialized = True

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Members.HandleSelectedEventChanged

		Await Me.Members.LoadMetadataAsync()

		'and set values
		Me.Members.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)

	End Function

	''' <summary>
	''' Wishes follow both the event and the Demands section, which forwards its day, plan, worktime
	''' and demand changes. The current demand, event and day are then pushed in that order. Demands
	''' only has to exist, and the constructor ensures that.
	''' </summary>
	Public Async Function InitializeWishesAsync() As Task

		Await Me.Wishes.LoadMetadataAsync()

		' bind notifications
		AddHandler Me.EventDetails.SelectedEventChanged, AddressOf Me.Wishes.HandleSelectedEventChanged
		AddHandler Me.Demands.SelectedDayChanged, AddressOf Me.Wishes.HandleSelectedDayChanged
		AddHandler Me.Demands.PlanChanged, AddressOf Me.Wishes.HandlePlanChanged
		AddHandler Me.Demands.PlansCreated, AddressOf Me.Wishes.HandlePlansCreated
		AddHandler Me.Demands.PlanDeleted, AddressOf Me.Wishes.HandlePlanDeleted
		AddHandler Me.Demands.WorktimeChanged, AddressOf Me.Wishes.HandleWorktimeChanged
		AddHandler Me.Demands.WorktimeCreated, AddressOf Me.Wishes.HandleWorktimeCreated
		AddHandler Me.Demands.SelectedDemandChanged, AddressOf Me.Wishes.HandleSelectedDemandChanged

		Me.Wishes.HandleSelectedDemandChanged(Me.Demands.SelectedDemand)
		Me.Wishes.HandleSelectedEventChanged(Me.EventDetails.SelectedEvent)
		Me.Wishes.HandleSelectedDayChanged(Me.Demands.SelectedDay)

	End Function

	''' <summary>
	''' Loads posts for the demand selected right now. Later demand changes arrive through
	''' HandleSelectedDemandChanged once InitializeDemandsAsync has run.
	''' </summary>
	Public Async Function InitializePostsAsync() As Task

		If Me.Demands Is Nothing Then Return

		Await Me.LoadDemandPosts(Me.Demands.SelectedDemand)

	End Function
#End Region ' Initialize Subviewmodels


	''' <summary>
	''' Handles messages from the message client. The given id is passed to EventDetails, which does
	''' the loading.
	''' </summary>
	Public Async Sub OnSelectedEventChanged(eventId As Guid)

		Await Me.EventDetails.LoadEventAsync(eventId)

	End Sub

	''' <summary>
	''' A cleared selection becomes Guid.Empty. The three reloads run one after another, each only
	''' when its Initialize method has set the switch.
	''' </summary>
	Public Async Sub HandleSelectedEventChanged(ev As Models.Events.Event)

		Dim eventId = If(ev Is Nothing, Guid.Empty, ev.EventUID)

		If Me._loadNotes Then
			Await Me.Notes.LoadNotesAsync(HumanResourcesEnums.NotizenLinkTypen.Event, eventId)
		End If

		If Me._loadDocuments Then
			Await Me.Documents.LoadDocumentsAsync(HumanResourcesEnums.AnhangLinkTypen.Event, eventId)
		End If

		If Me._loadLists Then
			Await Me.TreeLists.LoadListsAsync(HumanResourcesEnums.TreeListLinkTyp.Event, eventId)
		End If

	End Sub

	Public Async Function SaveChangesAsync() As Task

		Try

			' IsBusy is forced True for the whole save. The Finally block recomputes it from the
			' sections instead of simply clearing it, so a section that is still loading keeps the
			' screen busy.
			Me.IsBusy = True
			' Both commits run on a task-pool thread in this order. If either throws, the
			' exception surfaces at the Await and the Catch reports it.
			Await Task.Factory.StartNew(Sub()
											Me._repository.SaveChanges()
											Me._dataComponentes.SaveChanges()
										End Sub)

			' EventDetails is told about the save along with the message client, which may be
			' Nothing.
			Me.EventDetails.OnSavingSuccessfull(Me._messageClient)

			' HasChanges is cleared only after both commits have succeeded. On failure every flag
			' stays set, so the changes can be saved again. Posts is not reset here.
			Me.Agenda.HasChanges = False
			Me.Bookings.HasChanges = False
			Me.Demands.HasChanges = False
			Me.Documents.HasChanges = False
			Me.Editors.HasChanges = False
			Me.EditTask.HasChanges = False
			Me.EventDetails.HasChanges = False
			Me.Functions.HasChanges = False
			Me.Locations.HasChanges = False
			Me.Members.HasChanges = False
			Me.Notes.HasChanges = False
			Me.Rooms.HasChanges = False
			Me.Rtf.HasChanges = False
			Me.Tasks.HasChanges = False
			Me.TreeLists.HasChanges = False
			Me.Wishes.HasChanges = False

		Catch ex As Exception
			' Errors are reported with the localized saving-error text and the method name, and
			' they are not rethrown.
			Me._services.GetExceptionHandler()?.HandleException(Me._services.GetLocalizationService()?.ErrorSavingData, ex, NameOf(SaveChangesAsync))
		Finally
			Me.IsBusyChanged()
		End Try

	End Function

End Class

End Namespace
