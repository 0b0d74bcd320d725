' Lets the user pick one event template and set four include flags: agenda, demands, editors and
' functions. LoadTemplatesAsync fills Events on a worker thread through GetEvents. GetEvents asks
' the optional filter resolver for business ids and sorts the repository's templates. Each flag
' setter and the SelectedEvent setter also raise CanSave, so bound controls re-query it after
' every relevant change. CanSave needs a selected event and at least one flag, and all four flags
' start as True.
Imports Models.Events
Imports ViewModels.Services

Namespace EventManagement

	Partial Public Class SelectEventTemplateViewModel
		Inherits ViewModelBase

		''' <summary>
		''' Rejects each missing dependency at once, so later members can use the three fields
		''' without null checks.
		''' </summary>
		Sub New(ByVal repository As IEventsUnitOfWork, ByVal services As IServicesFactory, ByVal commands As IEventModuleCommandsFactory)
			If repository Is Nothing Then Throw New ArgumentNullException("repository")
			If services Is Nothing Then Throw New ArgumentNullException("services")
			If commands Is Nothing Then Throw New ArgumentNullException("commands")

			_repository = repository
			_services = services
			_commands = commands
		End Sub


		Private _repository As IEventsUnitOfWork
		Private _services As IServicesFactory
		Private _commands As IEventModuleCommandsFactory
		Private _events As IList(Of [Event])
		Public Property Events As IList(Of [Event])
			Get
				Return Me._events
			End Get
			Set(value As IList(Of [Event]))
				' Object.Equals means assigning the same list instance again raises no
				' notification.
				If Not Object.Equals(Me._events, value) Then
					Me._events = value
					Me.OnPropertyChanged("Events")
				End If
			End Set
		End Property

		Private Function GetEvents() As IList(Of [Event])
			' If no filter resolver is available, Nothing is passed straight on to GetTemplates.
			Dim businesses As IEnumerable(Of Guid) = _services.GetFilterResolver()?.GetBusinesses()
			' Ties on IdPrefix fall through to Id, then IdSuffix, then Name. ToList runs the query
			' here, on the worker thread, rather than later on the caller's thread.
			Return _repository.Events.GetTemplates(businesses).OrderBy(Function(ev) ev.IdPrefix).ThenBy(Function(ev) ev.Id).ThenBy(Function(ev) ev.IdSuffix).ThenBy(Function(ev) ev.Name).ToList()
		End Function

		Private _selectedEvent As [Event]
		Public Property SelectedEvent As [Event]
			Get
				Return Me._selectedEvent
			End Get
			Set(value As [Event])
				If Not Object.Equals(Me._selectedEvent, value) Then
					Me._selectedEvent = value
					Me.OnPropertyChanged("SelectedEvent")
					Me.OnPropertyChanged("CanSave")
				End If
			End Set
		End Property

		Private _useAgenda As Boolean = True
		Public Property UseAgenda As Boolean
			Get
				Return Me._useAgenda
			End Get
			Set(value As Boolean)
				If Me._useAgenda <> value Then
					Me._useAgenda = value
					Me.OnPropertyChanged("UseAgenda")
					Me.OnPropertyChanged("CanSave")
				End If
			End Set
		End Property

		Private _useDemands As Boolean = True
		Public Property UseDemands As Boolean
			Get
				Return Me._useDemands
			End Get
			Set(value As Boolean)
				If Me._useDemands <> value Then
					Me._useDemands = value
					Me.OnPropertyChanged("UseDemands")
					Me.OnPropertyChanged("CanSave")
				End If
			End Set
		End Property

		Private _useEditors As Boolean = True
		Public Property UseEditors As Boolean
			Get
				Return Me._useEditors
			End Get
			Set(value As Boolean)
				If Me._useEditors <> value Then
					Me._useEditors = value
					Me.OnPropertyChanged("UseEditors")
					Me.OnPropertyChanged("CanSave")
				End If
			End Set
		End Property

		Private _useFunctions As Boolean = True
		Public Property UseFunctions As Boolean
			Get
				Return Me._useFunctions
			End Get
			Set(value As Boolean)
				If Me._useFunctions <> value Then
					Me._useFunctions = value
					Me.OnPropertyChanged("UseFunctions")
					Me.OnPropertyChanged("CanSave")
				End If
			End Set
		End Property

		Public ReadOnly Property CanSave As Boolean
			Get
				' Example: with an event selected and only UseFunctions left True, this is True.
				' Clearing that last flag as well makes it False.
				Return Me._selectedEvent IsNot Nothing AndAlso (Me._useAgenda OrElse Me._useDemands OrElse Me._useEditors OrElse Me._useFunctions)
			End Get
		End Property

		Public Async Function LoadTemplatesAsync() As Task
			' BusyOperations is a counter, so overlapping loads keep the view busy until the last
			' one ends. Finally always performs the decrement, even when loading fails.
			Me.BusyOperations += 1
			Try
				Me.Events = Await Task.Run(Of IList(Of [Event]))(AddressOf GetEvents)
			Catch ex As Exception
				' Failures are reported rather than rethrown, and Events keeps its previous value.
				' Either service may be absent, in which case nothing is reported.
				Me._services.GetExceptionHandler()?.HandleException(Me._services.GetLocalizationService()?.ErrorLoadingEvents, ex, "LoadTemplatesAsync")
			Finally
				Me.BusyOperations -= 1
			End Try
		End Function

	End Class
End Namespace
