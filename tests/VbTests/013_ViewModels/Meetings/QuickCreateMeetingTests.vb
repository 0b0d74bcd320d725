Imports HumanResourcesEnums
Imports Models.Employees
Imports Models.MeetingManagement
Imports ViewModels.MeetingManagement
Imports Xunit

''' <summary>
''' Checks that QuickCreateMeetingViewModel makes the creating user the meeting's leader and refuses
''' to save without one.
''' </summary>
Public Class QuickCreateMeetingTests

    <Fact>
    Public Async Function QuickCreate_LetsTheUserLeadTheNewMeetingAndSavesItOnlyWhileItHasALeader() As Task
        Dim user = Guid.NewGuid(), colleague = Guid.NewGuid()
        ' Builds one Employment for each requested id, so every participant id asked for resolves.
        Dim employments = New InterfaceFake(Of IEmploymentsRepository)().Answer("GetEmployments",
            Function(a) DirectCast(a(0), IEnumerable(Of Guid)).Select(Function(id) New Employment With {.EmploymentUID = id}).ToList())
        Dim added As New List(Of Object)
        ' Both repositories share this Add answer, so added lists the meeting and participants in
        ' the order the view model adds them.
        Dim record As Func(Of Object(), Object) = Function(a)
                                                      added.Add(a(0))
                                                      Return Nothing
                                                  End Function
        Dim meetings = New InterfaceFake(Of IMeetingsRepository)().Answer("Add", record)
        Dim participants = New InterfaceFake(Of IParticipantsRepository)().Answer("Add", record)
        Dim saves = 0
        Dim repository = New InterfaceFake(Of IMeetingsUnitOfWork)().Answer("get_Employment", Function(a) employments.Instance).
            Answer("get_Meetings", Function(a) meetings.Instance).Answer("get_Participants", Function(a) participants.Instance).
            Answer("SaveChanges", Function(a)
                                      saves += 1
                                      Return Nothing
                                  End Function)
        ' The preset names only the colleague as a participant. The user is passed separately to
        ' the constructor.
        Dim preset As New QuickMeetingPreset With {.Titel = "Jour fixe", .StartDate = New Date(2026, 9, 1, 10, 0, 0), .EndDate = New Date(2026, 9, 1, 11, 0, 0), .Participants = {colleague}}
        Dim viewModel As New QuickCreateMeetingViewModel(repository.Instance, user, preset, New InterfaceFake(Of ViewModels.Solrotro.ISolrotroViewModelsFactory)().Instance)

        ' CreateMeeting adds the user as Verantwortlich and the colleague as Teilnehmer, and links
        ' both to the new meeting's id.
        viewModel.Meeting = Await viewModel.CreateMeeting(preset)
        Dim leader = viewModel.Participants.Single(Function(p) p.TypeItemUID = user)
        Assert.Equal(TeilnehmerTypen.Verantwortlich, leader.ParticipationType)
        Assert.Equal(TeilnehmerTypen.Teilnehmer, viewModel.Participants.Single(Function(p) p.TypeItemUID = colleague).ParticipationType)
        Assert.True(viewModel.Participants.All(Function(p) p.MeetingUID = viewModel.Meeting.MeetingUID))

        ' A save adds the meeting first and then both participants, three entries in all, and
        ' calls SaveChanges once.
        Assert.True(Await viewModel.SaveNewMeeting())
        Assert.Equal(3, added.Count)
        Assert.Same(viewModel.Meeting, added(0))

        ' Removing the leader leaves no Verantwortlich. The save then returns False without
        ' calling SaveChanges again, so saves stays at 1.
        viewModel.SelectedParticipant = leader
        viewModel.RemoveParticipant()
        Assert.False(Await viewModel.SaveNewMeeting())
        Assert.Equal(1, saves)
    End Function

End Class
