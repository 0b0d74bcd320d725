' Loads the signed-in employee's teamdesk rights and exposes one merged value through
' ITeamdeskRightsProvider. LoadRights reads the stored JSON entries on a background task and turns
' each into a TeamdeskRights. It then assigns the result to Rights, which raises PropertyChanged
' and then RightsChanged, but only when the value differs. Until a load assigns something, Rights
' returns a default object with AllowStartTab set. Every service call is null-conditional, so
' without services no employee id is found and nothing loads.
Imports Models.EmploymentRights
Imports Models.Solrotro
Imports ViewModels.Employments.Roles
Imports ViewModels.Solrotro.Rights
Imports ViewModels.Services
Imports Newtonsoft.Json

Namespace Solrotro.Rights
	Public Class ApplyTeamdeskRightsViewModel
		Inherits AutoSaveViewModelBase
		Implements ITeamdeskRightsProvider

		Private ReadOnly _repository As ISolrotroUnitOfWork
		Private ReadOnly _services As IServicesFactory

		Public Event RightsChanged(sender As Object, e As EventArgs)

		Public Sub New(repository As ISolrotroUnitOfWork, Optional services As IServicesFactory = Nothing)
			If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
			_repository = repository
			_services = services
		End Sub

		Private Sub OnRightsChanged()
			RaiseEvent RightsChanged(Me, New EventArgs())
		End Sub

		Private _rights As TeamdeskRights
		''' <summary>
		''' Fallback returned by the getter while _rights is Nothing, so readers never get Nothing.
		''' </summary>
		Private ReadOnly _emptyTeamdeskRights As TeamdeskRights = New TeamdeskRights() With {.AllowStartTab = True}

		''' <summary>
		''' The final set of teamdesk rights
		''' </summary>
		Public Property Rights As TeamdeskRights Implements ITeamdeskRightsProvider.Rights
			Get
				Return If(_rights, _emptyTeamdeskRights)
			End Get
			Set(value As TeamdeskRights)
				' Assigning an equal value raises neither PropertyChanged nor RightsChanged.
				If Equals(_rights, value) Then Return
				_rights = value
				OnPropertyChanged(NameOf(Rights))
				OnRightsChanged()
			End Set
		End Property

		Public Async Function LoadRights() As Task
			Try
				_services?.GetLoadingNotificationService()?.StartLoading(Me, Nothing)
				Dim employeeId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()

				If employeeId.HasValue Then

					' The repository read and JSON parsing run off the calling thread, and the
					' result is assigned to Rights after the await.
					Dim gatheredRights As List(Of TeamdeskRights) = Await Task.Factory.StartNew(Function()
																									Dim foundRights As IList(Of EmploymentRight) = _repository.EmploymentRights.GetEmploymentRights(employeeId.Value, HumanResourcesEnums.MitarbeiterrechteTypen.TeamdeskRechte)
																									Dim listOfTeamdeskRights As New List(Of TeamdeskRights)
																									For Each uiAndSpecificsDto In foundRights
																										listOfTeamdeskRights.Add(JsonConvert.DeserializeObject(Of TeamdeskRights)(uiAndSpecificsDto.Value))
																									Next
																									Return listOfTeamdeskRights
																								End Function)
					' If no entries are found, the earlier Rights value is kept rather than reset.
					If gatheredRights Is Nothing OrElse gatheredRights.Count = 0 Then Return

					' Two or more entries are merged by RightsCombiner, and a single entry is used
					' as is.
					If gatheredRights.Count > 1 Then
						Rights = RightsCombiner.CombineTeamdeskRights(gatheredRights)
					Else
						Rights = gatheredRights.FirstOrDefault()
					End If

				End If
			Catch ex As Exception
				' Repository or JSON failures go to the exception handler, and Rights keeps its
				' previous value.
				_services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingRights, ex, NameOf(LoadRights))
			Finally
				_services?.GetLoadingNotificationService()?.EndLoading(Me)
			End Try
		End Function
	End Class
End Namespace
