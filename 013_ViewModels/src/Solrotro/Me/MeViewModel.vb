' Groups six sub view models for the user's own area and saves and loads them through one place.
' The constructor gets each sub view model from the factory and registers this class as its
' auto-save listener. Save requests from any of them then reach OnSaveChanges here.
' InitializeAsync loads them one after another while a loading notification runs.
Imports ViewModels.TreeLists
Imports ViewModels.Notes
Imports ViewModels.Solrotro.Tasks
Imports Models.TaskManagement
Imports ViewModels.Services

Namespace Solrotro.Me
Public Class MeViewModel
	Inherits AutoSaveViewModelBase
	Implements IAutoSaveListener
  ''' <summary>
  ''' Sub view models call this when they want to save, and it forwards the request to
  ''' OnSaveChanges.
  ''' </summary>
  Public Sub SaveChanges() Implements IAutoSaveListener.SaveChanges
    Me.OnSaveChanges
  End Sub

	''' <summary>
	''' This may be Nothing, so every use goes through null-conditional access.
	''' </summary>
	Private _services As IServicesFactory


	Private _EditMyDataViewModel As EditMyDataViewModel
	Public ReadOnly Property EditMyDataViewModel As EditMyDataViewModel
		Get
			Return _EditMyDataViewModel
		End Get
	End Property

	Private _MyTimesViewModel As MyTimesViewModel
	Public ReadOnly Property MyTimesViewModel As MyTimesViewModel
		Get
			Return _MyTimesViewModel
		End Get
	End Property

	Private _ListsViewModel As TreeLists.TreeListsViewModel
	Public ReadOnly Property ListsViewModel As TreeLists.TreeListsViewModel
		Get
			Return _ListsViewModel
		End Get
	End Property


	Private _NotesViewModel As Notes.NotesViewModel
	Public ReadOnly Property NotesViewModel As Notes.NotesViewModel
		Get
			Return _NotesViewModel
		End Get
	End Property

	Private _TaskBoardControllerViewModel As Tasks.TaskBoardControllerViewModel
	Public ReadOnly Property TaskBoardControllerViewModel As Tasks.TaskBoardControllerViewModel
		Get
			Return _TaskBoardControllerViewModel
		End Get
	End Property


	Private _MyVacationsViewModel As MyVacationsViewModel
	Public ReadOnly Property MyVacationsViewModel As MyVacationsViewModel
		Get
			Return _MyVacationsViewModel
		End Get
	End Property
	''' <summary>
	''' Each sub view model is fetched and given AddListener(Me) before EnableHandleSubViewmodels is
	''' called last.
	''' </summary>
	Public Sub New(viewmodelsFactory As ISolrotroViewModelsFactory,
								 Optional services As IServicesFactory = Nothing)
		Me._services = services

		Me._EditMyDataViewModel = viewmodelsFactory.GetEditMyDataViewModel
		Me.EditMyDataViewModel.AddListener(Me)

		Me._MyTimesViewModel = viewmodelsFactory.GetMyTimesViewModel
		Me.MyTimesViewModel.AddListener(Me)

		Me._ListsViewModel = viewmodelsFactory.GetTreeListViewModel
		Me.ListsViewModel.AddListener(Me)

		Me._NotesViewModel = viewmodelsFactory.GetNotesViewModel
		Me.NotesViewModel.AddListener(Me)

		Me._TaskBoardControllerViewModel = viewmodelsFactory.GetTaskBoardControllerViewModel
		Me.TaskBoardControllerViewModel.AddListener(Me)

		Me._MyVacationsViewModel = viewmodelsFactory.GetMyVacationsViewModel
		Me.MyVacationsViewModel.AddListener(Me)

		Me.EnableHandleSubViewmodels()
	End Sub

	Public Async Function InitializeAsync() As Task
		Try
			' StartLoading is paired with EndLoading in the Finally block, so the notification
			' ends even if a load throws.
			Me._services?.GetLoadingNotificationService()?.StartLoading(Me, Nothing)

			' Each load is awaited before the next one starts, so the loads run one at a time.
			Await Me.EditMyDataViewModel.InitializeAsync()
			Await Me.MyTimesViewModel.InitializeAsync()
			' The task board starts with overdue tasks selected.
			Await Me.TaskBoardControllerViewModel.InitializeAsync(TaskSelectionListContents.OverdueTasks, True, True)
			Await Me.MyVacationsViewModel.InitializeAsync()

			' If services or the environment provider is Nothing, the result is Nothing and
			' HasValue is False. Lists and notes are then not loaded at all.
			Dim employmentId = Me._services?.GetEnvironmentProvider?.GetUserEmploymentId
			If employmentId.HasValue Then
				Await Me.ListsViewModel.LoadListsAsync(HumanResourcesEnums.TreeListLinkTyp.Mitarbeiter, employmentId.Value)
				Await Me.NotesViewModel.LoadNotesAsync(HumanResourcesEnums.NotizenLinkTypen.Employment, employmentId.Value, Nothing)
			End If
		Finally
			Me._services?.GetLoadingNotificationService()?.EndLoading(Me)
		End Try


	End Function
End Class
End Namespace
