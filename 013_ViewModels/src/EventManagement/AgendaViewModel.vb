Imports Models.Events
Imports ViewModels.Services

Namespace EventManagement
  ''' <summary>
  ''' The agenda of an event, its tops in their order; DurationSpans is the unit its durations
  ''' are entered in. A template copy that took the agenda along reloads it.
  ''' </summary>
  Partial Public Class AgendaViewModel
    Inherits EventItemsViewModel(Of AgendaTop)

    Public Enum DurationSpans
      Days
      Hours
      Minutes
    End Enum

    Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory)
      MyBase.New(repository, services)
    End Sub

    Protected Overrides Function GetEventItems(eventId As Guid) As IEnumerable(Of AgendaTop)
      Return Repository.Tops.GetEventTops(eventId).OrderBy(Function(t) t.SortId)
    End Function

    Public Sub HandleCopiedFromTemplate(ev As [Event], templateInfo As Commands.TemplateSelectionResult)
      If templateInfo.CopyAgenda Then HandleSelectedEventChanged(ev)
    End Sub

  End Class
End Namespace
