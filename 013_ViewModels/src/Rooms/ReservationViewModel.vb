' Coordinates one reservation editing screen by owning five child view models: reservation
' details, notes, seating plans, a task list and a single task editor. It subscribes to each
' child's PropertyChanged and folds their IsBusy and HasChanges flags into its own, so the screen
' shows one busy and one dirty state. When the details child reports a new selected reservation,
' the notes are reloaded for it. The seating plans and task list follow that selection only after
' InitializeSeatingPlans and InitializeTasks run. The task editor follows the task list only after
' InitializeTaskDetailsAsync runs.
Imports System.Data.Entity
Imports HumanResourcesEnums
Imports Models.HumanResources
Imports Models.Notes
Imports Models.Rooms
Imports Models.TaskManagement
Imports ViewModels.CongaSupport
Imports ViewModels.Notes
Imports ViewModels.Services
Imports ViewModels.TaskManagement

Namespace Rooms

	Partial Public Class ReservationViewModel
		Inherits ViewModelBase
		Implements IDisposable

#Region " Declarations "

		''' <summary>
		''' Child view models are created once in the constructor and never replaced, so handlers
		''' attached to them stay valid until Dispose.
		''' </summary>
		Private _Notes As NotesViewModel
		Private _ReservationDetails As EditReservationViewModel
		Private _SeatingPlans As ReservationSeatingPlansViewModel
		Private _EditTask As FlatTaskViewModel
		Private _Tasks As ReservationTasksViewModel

		Private _repository As IRoomsUnitOfWork
		Private _services As IServicesFactory

		Private _isSaving As Boolean

#End Region

#Region " Properties "

		Public ReadOnly Property Notes As NotesViewModel
			Get
				Return _Notes
			End Get
		End Property

		Public ReadOnly Property ReservationDetails As EditReservationViewModel
			Get
				Return _ReservationDetails
			End Get
		End Property

		Public ReadOnly Property SeatingPlans As ReservationSeatingPlansViewModel
			Get
				Return _SeatingPlans
			End Get
		End Property

		Public ReadOnly Property EditTask As FlatTaskViewModel
			Get
				Return _EditTask
			End Get
		End Property

		Public ReadOnly Property Tasks As ReservationTasksViewModel
			Get
				Return _Tasks
			End Get
		End Property

#End Region

#Region " Constructor "

		''' <summary>
		''' The children are built in a fixed order. The seating plan and task children take lambdas
		''' that read ReservationDetails.SelectedReservation at call time rather than a snapshot, so
		''' they always see the current selection. dataComponents is passed through without a null
		''' check.
		''' </summary>
		Public Sub New(repository As IRoomsUnitOfWork,
					   dataComponents As IRoomsDataComponentSystem,
					   services As IServicesFactory,
					   commands As IRoomsModuleCommandFactory,
					   commandComponents As CommandComponentSystem)

			If (repository Is Nothing) Then Throw New ArgumentNullException(NameOf(repository))
			If (services Is Nothing) Then Throw New ArgumentNullException(NameOf(services))
			If (commands Is Nothing) Then Throw New ArgumentNullException(NameOf(commands))
			If (commandComponents Is Nothing) Then Throw New ArgumentNullException(NameOf(commandComponents))

			_repository = repository
			_services = services
			_EditTask = CreateEditTask(dataComponents, services, commandComponents)
			_Notes = CreateNotes(repository, services, commands)
			_ReservationDetails = CreateReservationDetails(repository, services, commands)
			_SeatingPlans = CreateSeatingPlans(repository, services, commands)
			_Tasks = CreateTasks(repository, services, commands)
		End Sub

		Private Function CreateNotes(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory) As NotesViewModel
			Dim notesRepository As INotesRepository = repository.NotesRepository
			Dim environmentProvider As IEnvironmentInfoProvider = services.GetEnvironmentProvider
			' The null-conditional call leaves currentEmployment empty when no environment
			' provider is returned, and the next line then falls back to Guid.Empty.
			Dim currentEmployment = environmentProvider?.GetUserEmploymentId
			Dim currentEmploymentId As Guid = If(currentEmployment.HasValue, currentEmployment.Value, Guid.Empty)
			Dim viewModel = New NotesViewModel(notesRepository,
											   currentEmploymentId,
											   services.GetExceptionHandler,
											   commands.GetCreateNoteCommand,
											   services.GetEnumNamesService,
											   commands.GetEditRtfCommand,
											   commands.GetLoadRtfCommand,
											   commands.GetSaveRtfCommand,
											   commands.GetGetRtfTemplatesCommand,
											   commands.GetEditNoteCommand,
											   commands.GetPrintNoteCommand,
											   services.GetLocalizationService,
											   commands.GetSelectParentNoteCommand,
											   commands.GetGetEmployeeCommand,
											   commands.GetSwitchNoteLinkCommand,
											   Nothing,
											   Nothing)
			AddHandler viewModel.PropertyChanged, AddressOf Notes_PropertyChanged
			Return viewModel
		End Function

		Private Function CreateEditTask(repository As IRoomsDataComponentSystem, services As IServicesFactory, commands As CommandComponentSystem) As FlatTaskViewModel
			Dim viewModel = New FlatTaskViewModel(repository, services, commands, False)
			AddHandler viewModel.PropertyChanged, AddressOf EditTask_PropertyChanged
			Return viewModel
		End Function

		Private Function CreateReservationDetails(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory) As EditReservationViewModel
			Dim viewModel = New EditReservationViewModel(repository, services, commands)
			AddHandler viewModel.PropertyChanged, AddressOf Reservation_PropertyChanged
			AddHandler viewModel.SelectedReservationChanged, AddressOf HandleSelectedReservationChanged
			Return viewModel
		End Function

		Private Function CreateSeatingPlans(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory) As ReservationSeatingPlansViewModel
			' The lambda defers the lookup, so the child never holds a stale reservation
			' reference.
			Dim viewModel = New ReservationSeatingPlansViewModel(repository, services, commands, Function() ReservationDetails.SelectedReservation)
			AddHandler viewModel.PropertyChanged, AddressOf SeatingPlans_PropertyChanged
			Return viewModel
		End Function

		Private Function CreateTasks(repository As IRoomsUnitOfWork, services As IServicesFactory, commands As IRoomsModuleCommandFactory) As ReservationTasksViewModel
			Dim viewModel = New ReservationTasksViewModel(repository, services, commands, Function() ReservationDetails.SelectedReservation)
			AddHandler viewModel.PropertyChanged, AddressOf Tasks_PropertyChanged
			Return viewModel
		End Function

#End Region

#Region " Event Handling "

		Private Sub EditTask_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case NameOf(IsBusy)
					SetIsBusy()
				Case NameOf(HasChanges)
					SetHasChanges()
			End Select
		End Sub

		Private Sub Notes_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case NameOf(IsBusy)
					SetIsBusy()
				Case NameOf(HasChanges)
					SetHasChanges()
			End Select
		End Sub

		''' <summary>
		''' Besides the shared busy and dirty flags, a change in HasInvalidReservations only
		''' re-raises CanSave, because that property depends on it.
		''' </summary>
		Private Sub Reservation_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case NameOf(IsBusy)
					SetIsBusy()
				Case NameOf(HasChanges)
					SetHasChanges()
				Case NameOf(ReservationDetails.HasInvalidReservations)
					OnPropertyChanged(NameOf(CanSave))
			End Select
		End Sub

		Private Sub SeatingPlans_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case NameOf(IsBusy)
					SetIsBusy()
				Case NameOf(HasChanges)
					SetHasChanges()
			End Select
		End Sub

		Private Sub Tasks_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case NameOf(IsBusy)
					SetIsBusy()
				Case NameOf(HasChanges)
					SetHasChanges()
			End Select
		End Sub

		''' <summary>
		''' Recomputes from all five children rather than trusting the child that raised the event.
		''' For example, if Notes and Tasks are both busy and Notes finishes, IsBusy stays True
		''' until Tasks also reports False.
		''' </summary>
		Private Sub SetIsBusy()
			IsBusy = ReservationDetails.IsBusy OrElse
					 Notes.IsBusy OrElse
					 SeatingPlans.IsBusy OrElse
					 Tasks.IsBusy OrElse
					 EditTask.IsBusy
		End Sub

		''' <summary>
		''' HasChanges is an OR over every child. CanSave is raised even when HasChanges keeps its
		''' value, because CanSave also depends on HasInvalidReservations.
		''' </summary>
		Private Sub SetHasChanges()
			HasChanges = ReservationDetails.HasChanges OrElse
						 Notes.HasChanges OrElse
						 SeatingPlans.HasChanges OrElse
						 Tasks.HasChanges OrElse
						 EditTask.HasChanges

			OnPropertyChanged(NameOf(CanSave))
		End Sub

#End Region

#Region " Methods "

		''' <summary>
		''' Subscribes the seating plans child to selection changes, then pushes the current
		''' selection once, so it is in step without waiting for the next change. Each call adds
		''' another subscription, so a second call would make the child handle every change twice.
		''' </summary>
		Public Sub InitializeSeatingPlans()
			AddHandler ReservationDetails.SelectedReservationChanged, AddressOf SeatingPlans.HandleSelectedReservationChanged
			SeatingPlans.HandleSelectedReservationChanged(ReservationDetails.SelectedReservation)
		End Sub

		''' <summary>
		''' Works the same way as InitializeSeatingPlans, but for the task list child.
		''' </summary>
		Public Sub InitializeTasks()
			AddHandler ReservationDetails.SelectedReservationChanged, AddressOf Tasks.HandleSelectedReservationChanged
			Tasks.HandleSelectedReservationChanged(ReservationDetails.SelectedReservation)
		End Sub

		''' <summary>
		''' For example, HasChanges True with HasInvalidReservations True yields False, so edits
		''' that contain an invalid reservation cannot be saved.
		''' </summary>
		Public ReadOnly Property CanSave As Boolean
			Get
				Return HasChanges AndAlso Not ReservationDetails.HasInvalidReservations
			End Get
		End Property

#Region " IDisposable Support "

		Private disposedValue As Boolean ' To detect redundant calls

		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			' disposedValue is set afterwards whether or not disposing is True, so a second call
			' does nothing. Only the handlers wired in the constructor and in
			' InitializeTaskDetailsAsync are detached here.
			If Not Me.disposedValue Then
				If disposing Then
					RemoveHandler EditTask.PropertyChanged, AddressOf EditTask_PropertyChanged

					RemoveHandler ReservationDetails.PropertyChanged, AddressOf Reservation_PropertyChanged
					RemoveHandler ReservationDetails.SelectedReservationChanged, AddressOf HandleSelectedReservationChanged

					RemoveHandler Notes.PropertyChanged, AddressOf Notes_PropertyChanged

					RemoveHandler SeatingPlans.PropertyChanged, AddressOf SeatingPlans_PropertyChanged

					RemoveHandler Tasks.PropertyChanged, AddressOf Tasks_PropertyChanged
					RemoveHandler Tasks.SelectedTaskChanged, AddressOf HandleSelectedTaskChanged
				End If
			End If
			Me.disposedValue = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
		End Sub

#End Region

#End Region

		''' <summary>
		''' Only loads metadata through the details child. Selection-driven loading happens later
		''' through the SelectedReservationChanged handlers.
		''' </summary>
		Public Async Function InitializeReservationDetailsAsync() As Task
			Await ReservationDetails.LoadMetadataAsync()
		End Function

		''' <summary>
		''' The handler is attached before the editor is initialized, and the current task is pushed
		''' only after InitializeAsync completes, so SetTask runs against an initialized editor.
		''' </summary>
		Public Async Function InitializeTaskDetailsAsync() As Task
			AddHandler Tasks.SelectedTaskChanged, AddressOf HandleSelectedTaskChanged

			Await EditTask.InitializeAsync()
			HandleSelectedTaskChanged(Tasks.SelectedTask)
		End Function

		''' <summary>
		''' As an Async Sub, this runs without the event raiser waiting for it. With no reservation
		''' selected, notes load for Guid.Empty under the room reservation link type.
		''' </summary>
		Private Async Sub HandleSelectedReservationChanged(res As RoomReservation)
			Await Notes.LoadNotesAsync(NotizenLinkTypen.Raumreservierung, If(res IsNot Nothing, res.Id, Guid.Empty))
		End Sub

		''' <summary>
		''' A Nothing selection clears the editor instead of loading, so deselecting a task leaves
		''' no stale task data.
		''' </summary>
		Private Async Sub HandleSelectedTaskChanged(task As TaskData)
			If task Is Nothing Then
				EditTask.Clear()
			Else
				Await EditTask.SetTask(task)
			End If
		End Sub

		''' <summary>
		''' Awaits the check and preparation step first, and awaits SaveAsync only when that step
		''' returns True. Otherwise nothing is written.
		''' </summary>
		Public Async Function SaveChangesAsync() As Task
			Dim canSaveChanges = Await CheckAndPrepareForSaveAsync()
			If canSaveChanges Then Await SaveAsync()
		End Function

	End Class

End Namespace
