Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement
Imports ViewModels.Services
Imports ViewModels.Solrotro
Imports ViewModels.Solrotro.Tasks
Imports Xunit

Namespace DataTests
    ''' <summary>
    ''' The task board controller over 012's Solrotro unit of work on MariaDB, with the filter,
    ''' smart view, task board and bookings view models that the program's factory hands it; the
    ''' tabs that these tests do not open are built over empty repositories.
    ''' </summary>
    Public Class TaskBoardControllerOnMariaDbTests
        ''' <summary>
        ''' Collects the exceptions that the fake handler receives. The tests that load data end by
        ''' asserting that it is empty, so a view model that reports a failure through the handler
        ''' fails the test instead of passing silently.
        ''' </summary>
        Private ReadOnly _errors As New List(Of Exception)
        ''' <summary>
        ''' xUnit creates a new instance of the class for each test, so every test gets fresh user,
        ''' business and department ids. These cannot collide with rows that another test stores or
        ''' fails to remove.
        ''' </summary>
        Private ReadOnly _user As Guid = Guid.NewGuid()
        Private ReadOnly _business As Guid = Guid.NewGuid()
        Private ReadOnly _department As Guid = Guid.NewGuid()

        ''' <summary>The signed-in user with its default business and department.</summary>
        Private Function Services() As IServicesFactory
            ' The environment fake answers with _user as the employment id. It also returns an
            ' employment whose default business and department are the two fields above, and the
            ' Manager visibility level. The money account stored in the bookings test carries the
            ' same business and department.
            Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().
                Answer("GetUserEmploymentId", Function(a) _user).
                Answer("GetUserEmploymentData", Function(a) New Models.Employees.Employment With {.EmploymentUID = _user, .DefaultBusiness = _business, .DefaultDepartment = _department}).
                Answer("GetVisibilityLevel", Function(a) Sichtbarkeitslevel.Manager).Instance
            ' Records the first Exception among the call's arguments, or Nothing if there is none,
            ' and returns Nothing. A reported error therefore lands in _errors and is not thrown
            ' into the view model.
            Dim handler = New InterfaceFake(Of IExceptionHandler)().Answer("HandleException", Function(a) As Object
                                                                                              _errors.Add(a.OfType(Of Exception).FirstOrDefault)
                                                                                              Return Nothing
                                                                                          End Function).Instance
            ' The dispatcher is answered with Nothing, so every view model built with these
            ' services gets no dispatcher.
            Return New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(a) environment).
                Answer("GetExceptionHandler", Function(a) handler).Answer("GetDispatcher", Function(a) Nothing).Instance
        End Function

        ''' <summary>
        ''' Builds the controller over a real SolrotroUnitOfWork and a fake view model factory whose
        ''' answers construct the real view models. withServices:=False withholds services from the
        ''' controller only; the child view models built by the factory still receive them. options
        ''' is passed through unchanged.
        ''' </summary>
        Private Function NewBoard(Optional withServices As Boolean = True, Optional options As SolrotroUserOptions = Nothing) As TaskBoardControllerViewModel
            Dim services = Me.Services()
            ' This one unit of work is handed to every Solrotro view model that the factory
            ' builds. The board, sprints, projects, teams and bookings tabs therefore read through
            ' the same instance.
            Dim work As New Repositories.Solrotro.SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)
            ' The JSON command turns the text in its first argument into a SmartView with
            ' Newtonsoft.Json. This is the reverse of how the overdue test serializes the view it
            ' stores.
            Dim json = New InterfaceFake(Of ViewModels.Common.IJSONConvertCommand)().
                Answer("Deserialize", Function(a) Newtonsoft.Json.JsonConvert.DeserializeObject(Of SmartView)(CStr(a(0)))).Instance
            ' The meetings and mails fakes answer nothing; the view models built over them are
            ' only constructed by the factory.
            Dim meetings = New InterfaceFake(Of Models.MeetingManagement.IMeetingsUnitOfWork)().Instance
            Dim mails = New InterfaceFake(Of Models.Mails.IMailsUnitOfWork)().Instance
            ' The InterfaceFake itself is kept so that answers can pass factory.Instance on. The
            ' task board, teams, meetings and mails view models then ask this same factory for
            ' their own children.
            Dim factory As New InterfaceFake(Of ISolrotroViewModelsFactory)()
            ' Each answer receives the call's arguments as an array. a(0) is cast to the filter,
            ' date span, context data or messenger delegate that the caller supplies, so a call
            ' with another argument type fails at the DirectCast.
            factory.Answer("GetTaskBoardViewModel", Function(a) New TaskBoardViewModel(work, factory.Instance, DirectCast(a(0), Func(Of Func(Of Models.Solrotro.Tasks.BoardTask, Boolean))), Nothing, services)).
                Answer("GetFlatTaskEditViewModel", Function(a) New ViewModels.TaskManagement.FlatTaskViewModel()).
                Answer("GetPostsConversationViewModel", Function(a) New ViewModels.Posts.PostConversationViewModel(New Repositories.Posts.PostsRepository(Contexts.ContextFactory))).
                Answer("GetTaskSummariesViewModel", Function(a) New ViewModels.TaskManagement.Summaries.TaskSummariesViewModel(work.TaskSummaries, DirectCast(a(0), Func(Of Models.Common.DateSpan)), services)).
                Answer("GetSelectSmartViewsViewModel", Function(a) New SelectSmartViewViewModel(work.ViewsRepository, _user, {Guid.Empty}, {Guid.Empty}, jsonCommand:=json)).
                Answer("GetSolrotroSprintsViewModel", Function(a) New SolroTroSprintsViewModel(work, _user)).
                Answer("GetSolrotroCustomerProjectsViewModel", Function(a) New SolrotroCustomerProjectsViewModel(work, _user, services)).
                Answer("GetSolrotroTeamsViewModel", Function(a) New SolroTroTeamsViewModel(work, _user, services, factory.Instance)).
                Answer("GetEditTeamViewModel", Function(a) New ViewModels.Organization.Teams.EditTeamViewModel(work, services)).
                Answer("GetProjectBookingsViewModel", Function(a) New Cashbook.ProjectBookingsViewModel(work, DirectCast(a(0), Func(Of Cashbook.ProjectBookingsViewModel.ProjectBookingContextData)), services)).
                Answer("GetTeamBookingsViewModel", Function(a) New Cashbook.TeamBookingsViewModel(work, DirectCast(a(0), Func(Of Cashbook.TeamBookingsViewModel.TeamBookingContextData)), services)).
                Answer("GetNotesViewModel", Function(a) New ViewModels.Notes.NotesViewModel(New InterfaceFake(Of Models.Notes.INotesRepository)().Instance, _user, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)).
                Answer("GetDocumentsViewModel", Function(a) New ViewModels.Documents.DocumentsViewModel(New InterfaceFake(Of Models.Documents.IAttachmentsDataComponent)().Instance)).
                Answer("GetTreeListViewModel", Function(a) New ViewModels.TreeLists.TreeListsViewModel(New InterfaceFake(Of Models.TreeLists.ITreeListDataComponent)().Instance)).
                Answer("GetMeetingsViewModel", Function(a) New ViewModels.MeetingManagement.MeetingCenterViewModel(meetings, factory.Instance, services)).
                Answer("GetMeetingListViewModel", Function(a) New ViewModels.MeetingManagement.MeetingListViewModel(meetings)).
                Answer("GetProtocolsViewModel", Function(a) New ViewModels.Common.ProtocolsViewModel(meetings, _user)).
                Answer("GetServiceTripsViewModel", Function(a) New ViewModels.ServiceTrips.ServiceTripsViewModel(Nothing)).
                Answer("GetStoredMailsViewModel", Function(a) New ViewModels.Mails.StoredMailsViewModel(mails, factory.Instance)).
                Answer("GetStoredMailsListViewModel", Function(a) New ViewModels.Mails.List.StoredMailsListViewModel(mails)).
                Answer("GetMailDetailViewModel", Function(a) New ViewModels.Mails.Detail.MailDetailViewModel(mails, factory.Instance, DirectCast(a(0), ViewModels.Mails.Messages.ISelectedMailChangedMessanger))).
                Answer("GetStoreMailDetailViewModel", Function(a) New ViewModels.Mails.Detail.StoreMailDetailViewModel(mails))
            ' The controller gets _user, the shared factory, the services or Nothing, and options,
            ' which may be Nothing.
            Return New TaskBoardControllerViewModel(_user, factory.Instance, If(withServices, services, Nothing), options)
        End Function

        ''' <summary>
        ''' Stores an employment, business, customer project, team, project membership and team
        ''' assignment for the user, and a money account in the user's default business and
        ''' department. The Bookings tab is opened on the customer project list and then the list is
        ''' switched to Teams; the bookings view model seen after the switch must offer and select
        ''' that same account.
        ''' </summary>
        <Fact>
        Public Async Function TeamBookingsTabOpenedAfterTheProjectsOffersTheTeamsMoneyAccount() As Task
            Dim project As New Kundenprojekte With {.KundenprojektUID = Guid.NewGuid(), .Bezeichnung = "Umbau"}
            Dim team As New FST_Teams With {.TeamUID = Guid.NewGuid(), .BetriebUID = _business, .Bezeichnung = "Service"}
            Dim account As New Models.Cashbook.MoneyAccount With {.AccountUID = Guid.NewGuid(), .BusinessUID = _business, .DepartmentUID = _department, .Name = "Kasse", .AccountNumber = 1}
            Store(New ADR_Beschäftigungen With {.BeschäftigungUID = _user, .MitarbeiterUID = Guid.NewGuid()}, New FST_Betriebe With {.BetriebUID = _business, .Bezeichnung = "Hof"}, project, team,
                  New Kundenprojektteilnehmer With {.ProjektbearbeiterUID = Guid.NewGuid(), .ProjektUID = project.KundenprojektUID, .BeschäftigungUID = _user},
                  New ADR_TeamZuordnungen With {.BeschäftigungUID = _user, .TeamUID = team.TeamUID})
            ' The account goes through a separate CashbookUnitOfWork and is saved before the board
            ' is built, so the board reads it from the database.
            Dim cashbook As New Repositories.Cashbook.CashbookUnitOfWork(Contexts.ContextFactory)
            cashbook.MoneyAccounts.Add(account)
            cashbook.SaveChanges()
            Try
                Dim board = NewBoard()
                Await board.InitializeAsync(TaskSelectionListContents.CustomerProject)
                Await board.SetTabVisible(ViewModels.TaskBoardTabs.Bookings)
                ' The account list fills after SetTabVisible returns. WaitFor polls until an
                ' account is selected, and only then is the list compared.
                Await WaitFor(Function() board.BookingsViewModel.SelectedMoneyAccount IsNot Nothing)
                Assert.Equal({account.AccountUID}, board.BookingsViewModel.MoneyAccounts.Select(Function(x) x.AccountUID))

                ' The bookings view model is read after switching to Teams and kept in a local.
                ' The wait and the three asserts then all look at one instance, even if the
                ' property changes again.
                Await board.InitializeAsync(TaskSelectionListContents.Teams)
                Dim teamBookings = board.BookingsViewModel
                Await WaitFor(Function() teamBookings.SelectedMoneyAccount IsNot Nothing)
                Assert.Equal({account.AccountUID}, teamBookings.MoneyAccounts.Select(Function(x) x.AccountUID))
                Assert.Equal(account.AccountUID, teamBookings.SelectedMoneyAccount.AccountUID)
                Assert.Empty(_errors)
            Finally
                ' Rows are removed link first: the account, team assignment and project membership
                ' go before the team, project, business and employment they point to. The Finally
                ' block runs even when an assert fails.
                RemoveRows(Function(c) c.GeldkontenSet, Function(x) x.GeldkontoUID = account.AccountUID)
                RemoveRows(Function(c) c.ADR_TeamZuordnungenSet, Function(x) x.TeamUID = team.TeamUID)
                RemoveRows(Function(c) c.KundenprojektteilnehmerSet, Function(x) x.ProjektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.FST_TeamsSet, Function(x) x.TeamUID = team.TeamUID)
                RemoveRows(Function(c) c.KundenprojekteSet, Function(x) x.KundenprojektUID = project.KundenprojektUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = _business)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = _user)
            End Try
        End Function

        ''' <summary>
        ''' Stores a smart view for the user that selects overdue tasks, and two tasks: one due
        ''' three days ago and one due in five days. The board opened on OverdueTasks must load that
        ''' stored view and list only the past-due task.
        ''' </summary>
        <Fact>
        Public Async Function MePagesOverdueBoardListsTheTasksOfItsStoredSmartView() As Task
            ' The view groups by state and limits deadlines to the past 30 days, so the task due
            ' in three days' past falls inside the range and the one due in five days does not.
            Dim view As New SmartView With {.ViewUID = Guid.NewGuid(), .Name = "Überfällig", .TaskSelection = TaskSelectionListContents.OverdueTasks, .TaskGrouping = TaskGroupings.State,
                                      .DeadlineRange = New TimeRange(TimeRangeActualities.Past, TimeRangeIntervals.Days, 30)}
            Dim later As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Bericht schreiben", .Art = TaskArten.Task, .BearbeiterUID = _user, .Fälligkeit = Date.Today.AddDays(5), .ErstelltAm = Date.Now}
            Dim task As New Tasks With {.TaskUID = Guid.NewGuid(), .Titel = "Angebot senden", .Art = TaskArten.Task, .BearbeiterUID = _user, .Fälligkeit = Date.Today.AddDays(-3), .ErstelltAm = Date.Now}
            Dim person As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = "Brandt", .Vorname = "Ina"}
            ' The view row holds the SmartView serialized with Newtonsoft.Json. This is the text
            ' that the fake JSON command deserializes back when the board reads the stored view.
            Store(person, New ADR_Beschäftigungen With {.BeschäftigungUID = _user, .MitarbeiterUID = person.MitarbeiterUID}, task, later,
                  New Ansichten With {.AnsichtUID = view.ViewUID, .Bezeichnung = view.Name, .Typ = ViewTypes.SmartView, .Serialisierung = ViewSerializations.Json,
                                      .AnsichtsOptionen = Newtonsoft.Json.JsonConvert.SerializeObject(view), .BeschäftigungUID = _user})
            Try
                Dim board = NewBoard()
                ' The stored view's id must come back as the selected smart view, which shows that
                ' the board found it for _user.
                Await board.InitializeAsync(TaskSelectionListContents.OverdueTasks, True, True)
                Assert.Equal(view.ViewUID, board.SmartViewsViewModel.SmartView.ViewUID)
                ' Only "Angebot senden" may be listed; "Bericht schreiben", due in five days, must
                ' be filtered out by the view's selection and range.
                Assert.Equal({"Angebot senden"}, board.TaskBoardViewModel.Tasks.Where(Function(t) t.TaskUID <> Guid.Empty).Select(Function(t) t.Name))
                Assert.Empty(_errors)
            Finally
                RemoveRows(Function(c) c.AnsichtenSet, Function(x) x.AnsichtUID = view.ViewUID)
                RemoveRows(Function(c) c.TasksSet, Function(x) x.TaskUID = task.TaskUID OrElse x.TaskUID = later.TaskUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = _user)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = person.MitarbeiterUID)
            End Try
        End Function

        ''' <summary>
        ''' The controller is given no services, but the factory answer still builds the task board
        ''' view model with the test's own services, so the board must exist.
        ''' </summary>
        <Fact>
        Public Sub BoardIsMadeWithoutTheOptionalServicesFactory()
            Assert.NotNull(NewBoard(withServices:=False).TaskBoardViewModel)
        End Sub

        ''' <summary>
        ''' Saving options must reach the auto-save listener both when the controller has no options
        ''' object and when the object's Project section is Nothing. In the second case, Project
        ''' must be filled in.
        ''' </summary>
        <Fact>
        Public Sub OptionsAreSavedWithoutUserOptionsAndIntoAMissingSection()
            ' Incremented once per SaveChanges call on the listener; the two SaveCurrentOptions
            ' calls must give exactly 2.
            Dim saves = 0
            Dim listener = New InterfaceFake(Of ViewModels.IAutoSaveListener)().Answer("SaveChanges", Function(a) As Object
                                                                                                     saves += 1
                                                                                                     Return Nothing
                                                                                                 End Function).Instance
            ' This board gets options Nothing, so the save runs without any user options object.
            Dim board = NewBoard()
            board.AddListener(listener)
            board.SaveCurrentOptions()
            ' The same object is handed to the controller, so a Project written by
            ' SaveCurrentOptions shows up here.
            Dim options As New SolrotroUserOptions With {.Project = Nothing}
            Dim other = NewBoard(options:=options)
            other.AddListener(listener)
            other.SaveCurrentOptions()
            Assert.NotNull(options.Project)
            Assert.Equal(2, saves)
        End Sub

        ''' <summary>
        ''' Opens the board on the Sprint list with no sprints stored. It expects ReloadAll to throw
        ''' NullReferenceException, then checks that a new smart view still reaches the task list
        ''' and that no error went through the handler.
        ''' </summary>
        <Fact>
        Public Async Function SmartViewChangeReloadsTasksAfterAFailedReloadOfAnEmptySprintList() As Task
            Dim board = NewBoard()
            Await board.InitializeAsync(TaskSelectionListContents.Sprint)
            Await Assert.ThrowsAsync(Of NullReferenceException)(AddressOf board.ReloadAll)
            Dim view As New SmartView With {.ViewUID = Guid.NewGuid(), .TaskSelection = TaskSelectionListContents.Sprint, .TaskGrouping = TaskGroupings.State}
            ' Setting the view on the smart views view model is expected to pass it on to the task
            ' board's list in the background. WaitFor polls until the very same instance arrives
            ' there.
            board.SmartViewsViewModel.SmartView = view
            Await WaitFor(Function() board.TaskBoardViewModel.Tasks.SmartView Is view)
            Assert.Same(view, board.TaskBoardViewModel.Tasks.SmartView)
            Assert.Empty(_errors)
        End Function

    End Class
End Namespace
