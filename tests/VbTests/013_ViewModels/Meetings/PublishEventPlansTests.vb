Imports Models.Events
Imports Models.Plans
Imports ViewModels.EventManagement
Imports ViewModels.Plans
Imports ViewModels.PushNotifications
Imports Xunit

''' <summary>
''' Checks that PublishEventPlansViewModel reports a failing push notification to the exception
''' handler instead of letting it escape.
''' </summary>
Public Class PublishEventPlansTests

    <Fact>
    Public Async Function SetStates_HandsAFailedPushNotificationToTheErrorHandler() As Task
        ' The event starts and ends on the same day as the single plan, so selecting that day
        ' covers the plan.
        Dim day = #2024-07-06#
        Dim ev As New [Event] With {.EventUID = Guid.NewGuid(), .EventStart = day, .EventEnd = day}
        Dim plan As New Plan With {.PlanId = Guid.NewGuid(), .EmploymentId = Guid.NewGuid(), .Day = day}
        Dim plans = New InterfaceFake(Of IPlansRepository)().Answer("GetEventPlans", Function(a) New List(Of Plan) From {plan}).Instance
        Dim events = New InterfaceFake(Of IEventsRepository)().Answer("GetEvent", Function(a) ev).Instance
        Dim repository = New InterfaceFake(Of ISetPlanStatesUnitOfWork)().Answer("get_Plans", Function(a) plans).Answer("get_Events", Function(a) events).Instance
        Dim failures As New List(Of Exception)
        ' HandleException records its second argument as the exception; the first argument is not
        ' examined.
        Dim handler = New InterfaceFake(Of ViewModels.Services.IExceptionHandler)().Answer("HandleException", Function(a) As Object
                                                                                                              failures.Add(DirectCast(a(1), Exception))
                                                                                                              Return Nothing
                                                                                                          End Function).Instance
        Dim services = New InterfaceFake(Of ViewModels.Services.IServicesFactory)().Answer("GetExceptionHandler", Function(a) handler).Instance
        ' SendNotificationsAsync returns an already faulted task, so the failure only surfaces
        ' when the view model awaits it.
        Dim push = New InterfaceFake(Of IPushNotificationCommand)().Answer("SendNotificationsAsync", Function(a) Task.FromException(New InvalidOperationException("push service down"))).Instance
        Dim commands = New InterfaceFake(Of IEventModuleCommandsFactory)().Answer("GetPushNotificationCommand", Function(a) push).Instance
        Dim viewModel As New PublishEventPlansViewModel(repository, services, ev.EventUID, True, commands)
        Await viewModel.InitializeAsync()
        ' Selecting the plan's day, entering a message and enabling push sends the plan through
        ' the push path.
        viewModel.SetSelectedDays({day})
        viewModel.MessageText = "Dein Einsatz steht fest"
        viewModel.SendPushMessages = True

        ' SetStatesAsync completes with False instead of throwing. The handler receives the push
        ' exception exactly once.
        Assert.False(Await viewModel.SetStatesAsync())
        Assert.Equal("push service down", failures.Single().Message)
    End Function

End Class
