Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Events
Imports ViewModels.EventManagement.Commands
Imports ViewModels.Services

Namespace EventManagement
  ''' <summary>
  ''' Edits an event: the selected event with its times and visibilities; PreparationTimeSpans is
  ''' the unit its preparation time is entered in. The event's other parts follow
  ''' SelectedEventChanged.
  ''' </summary>
  Partial Public Class EditEventViewModel
    Inherits ViewModelBase

    Public Enum PreparationTimeSpans
      Days
      Hours
      Minutes
    End Enum

    Private ReadOnly _repository As IEventsUnitOfWork

    Public Event SelectedEventChanged(ev As [Event])
    Public Event CopiedFromTemplate(ev As [Event], templateInfo As TemplateSelectionResult)
    Public Event NumberOfGuestsChanged()

    Public Sub New(repository As IEventsUnitOfWork, commands As IEventModuleCommandsFactory, services As IServicesFactory)
      _repository = repository
      SetServices(services)
    End Sub

    Private _selectedEvent As [Event]
    Public Property SelectedEvent As [Event]
      Get
        Return _selectedEvent
      End Get
      Private Set(value As [Event])
        _selectedEvent = value
        OnPropertyChanged()
        OnPropertyChanged(NameOf(IsEventSelected))
        RaiseEvent SelectedEventChanged(value)
      End Set
    End Property

    Public ReadOnly Property IsEventSelected As Boolean
      Get
        Return _selectedEvent IsNot Nothing
      End Get
    End Property

    Private _visibilities As IList(Of Visibility) = New List(Of Visibility)
    Public ReadOnly Property Visibilities As IList(Of Visibility)
      Get
        Return _visibilities
      End Get
    End Property

    ''' <summary>
    ''' The day of the event's begin at its start time.
    ''' </summary>
    Public ReadOnly Property EventStart As Date
      Get
        Return If(_selectedEvent Is Nothing, Date.Today, _selectedEvent.EventStart.Date.Add(_selectedEvent.EventStartTime))
      End Get
    End Property

    Public ReadOnly Property EventEnd As Date
      Get
        Return If(_selectedEvent Is Nothing, Date.Today, _selectedEvent.EventEnd.Date.Add(_selectedEvent.EventEndTime))
      End Get
    End Property

    Public ReadOnly Property EventPreparationStart As Date?
      Get
        Return _selectedEvent?.PreparationStart
      End Get
    End Property

    Public ReadOnly Property EventPreparationEnd As Date?
      Get
        Return _selectedEvent?.PreparationEnd
      End Get
    End Property

    ''' <summary>
    ''' Loads the event with its visibilities; an unknown id selects no event.
    ''' </summary>
    Public Async Function LoadEventAsync(eventId As Guid) As Task
      Try
        BusyOperations += 1
        Dim loaded = Await Task.Run(Function() Tuple.Create(_repository.Events.GetEvent(eventId), _repository.Visibilities.GetVisibilities(SichtbarkeitLinkTypen.Events, eventId)))
        _visibilities = If(loaded.Item2, New List(Of Visibility))
        OnPropertyChanged(NameOf(Visibilities))
        SelectedEvent = loaded.Item1
      Catch ex As Exception
        HandleException(ex, Function(s) s.ErrorLoadingData)
      Finally
        BusyOperations -= 1
      End Try
    End Function

    ''' <summary>
    ''' Tells the other clients that the selected event was saved.
    ''' </summary>
    Public Sub OnSavingSuccessfull(messageClient As IEventMessagesClient)
      If _selectedEvent Is Nothing Then Return
      messageClient?.SendEventsSaved({_selectedEvent.EventUID}, New Guid() {})
    End Sub

  End Class
End Namespace
