Imports Models.Events
Imports ViewModels.Services

Namespace EventManagement
    ''' <summary>
    ''' Base of the lists of the selected event (agenda, functions, locations, members, rooms):
    ''' each follows SelectedEventChanged; without an event the list is empty.
    ''' </summary>
    Public MustInherit Class EventItemsViewModel(Of TItem)
        Inherits LinkedItemsViewModel(Of TItem)

        Protected ReadOnly Repository As IEventsUnitOfWork

        Protected Sub New(repository As IEventsUnitOfWork, services As IServicesFactory)
            Me.Repository = repository
            SetServices(services)
        End Sub

        Protected MustOverride Function GetEventItems(eventId As Guid) As IEnumerable(Of TItem)

        Public Async Sub HandleSelectedEventChanged(ev As [Event])
            Await LoadItemsAsync(Function() If(ev Is Nothing, Enumerable.Empty(Of TItem)(), GetEventItems(ev.EventUID)), Function(s) s.ErrorLoadingData)
        End Sub

    End Class

    ''' <summary>
    ''' The functions of the event; a template copy that took the functions along reloads them.
    ''' </summary>
    Public Class FunctionsViewModel
        Inherits EventItemsViewModel(Of EventFunction)

        Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory)
            MyBase.New(repository, services)
        End Sub

        Protected Overrides Function GetEventItems(eventId As Guid) As IEnumerable(Of EventFunction)
            Return Repository.Functions.GetEventFunctions(eventId)
        End Function

        Public Sub HandleCopiedFromTemplate(ev As [Event], templateInfo As Commands.TemplateSelectionResult)
            If templateInfo.CopyFunctions Then HandleSelectedEventChanged(ev)
        End Sub

    End Class

    ''' <summary>
    ''' The locations the event is assigned to.
    ''' </summary>
    Public Class LocationAssignmentsViewModel
        Inherits EventItemsViewModel(Of LocationAssignment)

        Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory)
            MyBase.New(repository, services)
        End Sub

        Protected Overrides Function GetEventItems(eventId As Guid) As IEnumerable(Of LocationAssignment)
            Return Repository.LocationAssignments.GetEventAssignments(eventId)
        End Function

    End Class

    ''' <summary>
    ''' The members (participants) of the event.
    ''' </summary>
    Public Class EventMemberViewModel
        Inherits EventItemsViewModel(Of EventMember)

        Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory)
            MyBase.New(repository, services)
        End Sub

        Protected Overrides Function GetEventItems(eventId As Guid) As IEnumerable(Of EventMember)
            Return Repository.Members.GetEventMembers(eventId)
        End Function

    End Class

    ''' <summary>
    ''' The room reservations of the event.
    ''' </summary>
    Public Class EventRoomsViewModel
        Inherits EventItemsViewModel(Of Models.Rooms.RoomReservation)

        Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory, getSelectedEvent As Func(Of [Event]))
            MyBase.New(repository, services)
        End Sub

        Protected Overrides Function GetEventItems(eventId As Guid) As IEnumerable(Of Models.Rooms.RoomReservation)
            Return Repository.RoomReservations.GetEventReservations(eventId)
        End Function

    End Class
End Namespace
