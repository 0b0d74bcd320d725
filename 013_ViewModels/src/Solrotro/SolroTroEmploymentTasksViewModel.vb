' Provides a task-board filter bound to the signed-in user's employment. InitializeAsync loads
' that employment and assigns it to Employment. The setter then raises PropertyChanged,
' FilterChanged, LinkChanged and HeaderTextChanged in that order, so a listener that asks for
' GetActiveFilter or SelectedContentId already sees the new employment. The filter keeps only
' tasks whose EditorUID equals the employment's UID. BusyOperations is raised around the load.
Imports ViewModels.Services
Imports ViewModels.Solrotro.Tasks
Imports Models.Employees
Imports Models.Solrotro
Imports Models.Solrotro.Tasks
Imports Models.TaskManagement
Imports Employment = Models.Employees.Employment

Namespace Solrotro
	Public Class SolroTroEmploymentTasksViewModel
		Inherits AutoSaveViewModelBase
		Implements ITaskFilterViewModel

		Private ReadOnly _repository As ISolrotroUnitOfWork
		Private ReadOnly _services As IServicesFactory

		Public Sub New(repository As ISolrotroUnitOfWork, Optional services As IServicesFactory = Nothing)
			If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
			_repository = repository
			_services = services
		End Sub

		Private _employment As Employment
		Public Property Employment As Employment
			Get
				Return _employment
			End Get
			Set(value As Employment)
				' Assigning the same employment again raises no events.
				If Equals(_employment, value) Then Return
				_employment = value

				OnPropertyChanged(NameOf(Employment))
				OnFilterChanged()
				' When the employment is cleared, listeners receive Guid.Empty instead of Nothing.
				OnLinkChanged(If(value?.EmploymentUID, Guid.Empty))
				SetEmploymentNameHeader()
			End Set
		End Property


		Public Async Function InitializeAsync() As Task
			Try
				' The counter is incremented here and decremented in Finally, so it stays balanced
				' even when loading fails.
				BusyOperations += 1

				Dim employmentId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

				If employmentId.HasValue Then

					' The repository call runs on a background task, and the setter's events fire
					' after the await completes.
					Employment = Await Task.Factory.StartNew(Function() _repository.Employment.GetEmployment(employmentId.Value))
				Else
					' A missing id is thrown so it reaches the same exception handler as
					' repository failures, and Employment stays unchanged.
					Throw New ArgumentNullException(NameOf(employmentId))
				End If

			Catch ex As Exception
				_services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingEmployment, ex, NameOf(InitializeAsync))
			Finally
				BusyOperations -= 1
			End Try
		End Function

		Public Event FocusedContentChanged As ITaskFilterViewModel.FocusedContentChangedEventHandler Implements ITaskFilterViewModel.FocusedContentChanged
		Public Event FilterChanged As ITaskFilterViewModel.FilterChangedEventHandler Implements ITaskFilterViewModel.FilterChanged
		Public Event LinkChanged As ITaskFilterViewModel.LinkChangedEventHandler Implements ITaskFilterViewModel.LinkChanged
		Public Event HeaderTextChanged As ITaskFilterViewModel.HeaderTextChangedEventHandler Implements ITaskFilterViewModel.HeaderTextChanged

		Private Sub OnFilterChanged()
			RaiseEvent FilterChanged(Me)
		End Sub

		Private Sub OnLinkChanged(linkId As Guid)
			RaiseEvent LinkChanged(Me, linkId)
		End Sub

		''' <summary>
		''' Set the title text on header if employee updated/changed
		''' </summary>
		Private Sub SetEmploymentNameHeader()
			RaiseEvent HeaderTextChanged(Me, _employment?.EmployeeName)
		End Sub

		Private _availableTabLinks As New Dictionary(Of TaskBoardTabs, Integer)

		Public ReadOnly Property AvailableTabLinks As Dictionary(Of TaskBoardTabs, Integer) Implements ITaskFilterViewModel.AvailableTabLinks
			Get
				Return _availableTabLinks
			End Get
		End Property

		''' <summary>
		''' Gets the id of the selected content
		''' </summary>
		Public ReadOnly Property SelectedContentId As Guid? Implements ITaskFilterViewModel.SelectedContentId
			Get
				' This is Nothing until an employment is set.
				Return _employment?.EmploymentUID
			End Get
		End Property

		Public Sub SetSelectedContent(id As Guid) Implements ITaskFilterViewModel.SetSelectedContent
		End Sub

		Public Function GetActiveFilter() As Func(Of BoardTask, Boolean) Implements ITaskFilterViewModel.GetActiveFilter
			' Returns Nothing when no employment is set. Tasks without an EditorUID never match.
			' For example, a task whose EditorUID equals the employment's UID passes, and any
			' other UID fails.
			Return If(_employment Is Nothing, Nothing, New Func(Of BoardTask, Boolean)(Function(s) s.EditorUID.HasValue AndAlso s.EditorUID.Value = _employment.EmploymentUID))
		End Function

		Public Function GetItemIds() As IEnumerable(Of Guid) Implements ITaskFilterViewModel.GetItemIds
			' Always returns exactly one id, which is Guid.Empty when no employment is set.
			Return New Guid() {If(_employment?.EmploymentUID, Guid.Empty)}
		End Function
	End Class

End Namespace
