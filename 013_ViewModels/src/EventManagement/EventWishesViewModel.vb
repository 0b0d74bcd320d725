Imports Models.Events
Imports Models.Wishes
Imports ViewModels.Services

Namespace EventManagement
    ''' <summary>
    ''' The wishes to work on the demands' selected day in the selected demand's business and
    ''' department, of the employments that the event has not planned on that day yet. A change of
    ''' the day, the demand or the event's plans and worktimes reloads them.
    ''' </summary>
    Public Class EventWishesViewModel
        Inherits EventItemsViewModel(Of Wish)

        Private ReadOnly _getSelectedEvent As Func(Of [Event])
        Private _selectedDay As Date = Date.Today
        Private _selectedDemand As Demand

        Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory, messagesClient As IEventMessagesClient, getSelectedEvent As Func(Of [Event]))
            MyBase.New(repository, services)
            _getSelectedEvent = getSelectedEvent
        End Sub

        Protected Overrides Function GetEventItems(eventId As Guid) As IEnumerable(Of Wish)
            If _selectedDemand Is Nothing Then Return New Wish() {}
            Dim day = _selectedDay.Date
            Dim planned = Repository.Plans.GetEventPlans({eventId}, day, Nothing).Select(Function(p) p.EmploymentId).ToList()
            Return Repository.Wishes.GetWishes({_selectedDemand.BusinessId}, {_selectedDemand.DepartmentId}, day, day).
                Where(Function(w) Not planned.Contains(w.EmploymentId)).OrderBy(Function(w) w.WishtypeSort).ThenBy(Function(w) w.EmployeeNickname)
        End Function

        Private Sub Reload()
            HandleSelectedEventChanged(_getSelectedEvent?.Invoke())
        End Sub

        Public Sub HandleSelectedDayChanged(day As Date)
            _selectedDay = day
            Reload()
        End Sub

        Public Sub HandleSelectedDemandChanged(demand As Demand)
            _selectedDemand = demand
            Reload()
        End Sub

        Public Sub HandlePlanChanged(demand As Demand)
            Reload()
        End Sub

        Public Sub HandlePlansCreated(demands As IEnumerable(Of Demand))
            Reload()
        End Sub

        Public Sub HandlePlanDeleted(demand As Demand)
            Reload()
        End Sub

        Public Sub HandleWorktimeChanged(demand As Demand)
            Reload()
        End Sub

        Public Sub HandleWorktimeCreated(demand As Demand)
            Reload()
        End Sub

    End Class
End Namespace
