Imports Lorvator.DataModels.HumanResources
Imports Models.MeetingManagement
Imports Repositories.MeetingManagement
Imports ViewModels.MeetingManagement
Imports ViewModels.Services
Imports Xunit

Namespace DataTests
    ''' <summary>A stored meeting in 013's meeting centre and alternatives on 012's meeting unit of work on MariaDB.</summary>
    Public Class MeetingCenterOnMariaDbTests
        ''' <summary>
        ''' One employment id shared by every test in the class. It is the user both for the
        ''' services' environment and for view models that are given it directly.
        ''' </summary>
        Private Shared ReadOnly User As Guid = Guid.NewGuid()

        ''' <summary>The program's services as the meeting screens ask for them; a failure is reported and swallowed.</summary>
        Private Shared Function Services() As IServicesFactory
            ' Only GetUserEmploymentId is answered here, with User as a nullable Guid. The factory
            ' hands this environment out through GetEnvironmentProvider.
            Dim environment = New InterfaceFake(Of IEnvironmentInfoProvider)().Answer("GetUserEmploymentId", Function(a) CType(User, Guid?))
            Return New InterfaceFake(Of IServicesFactory)().Answer("GetEnvironmentProvider", Function(a) environment.Instance).Instance
        End Function

        Private Shared Function StoreMeeting(ParamArray rows As Func(Of Termine, Object)()) As Termine
            Dim meeting As New Termine With {.TerminUID = Guid.NewGuid(), .Titel = "Abnahme", .Von = #2031-05-06 10:00#, .Bis = #2031-05-06 11:00#}
            ' The meeting is saved in its own call before its rows, so it exists when they are
            ' inserted.
            Store(meeting)
            ' Each function builds a row from the stored meeting, so child rows can take its
            ' TerminUID. The array is passed directly as Store's ParamArray, so all of the
            ' meeting's rows go in one save.
            Store(rows.Select(Function(row) row(meeting)).ToArray())
            Return meeting
        End Function

        <Fact>
        Public Sub MeetingCenterLoadsTheMeetingWithItsContactPersonAndAlternatives()
            Dim contact As New Ansprechpartner With {.AnsprechpartnerUID = Guid.NewGuid(), .KundeUID = Guid.NewGuid(), .Rufname = "Frau Kern"}
            Store(contact, New AnsprechpartnerKontakte With {.KontakUID = Guid.NewGuid(), .AnsprechpartnerUID = contact.AnsprechpartnerUID, .Typ = 10, .Kontakt = "kern@example.org"})
            Dim meeting = StoreMeeting(Function(m As Termine) New TerminKundenTeilnehmer With {.TeilnehmerUID = Guid.NewGuid(), .TerminUID = m.TerminUID, .AnsprechpartnerUID = contact.AnsprechpartnerUID},
                                       Function(m As Termine) New Terminalternativen With {.TerminalternativeUID = Guid.NewGuid(), .TerminUID = m.TerminUID, .Datum = #2031-05-07 10:00#, .Endzeit = #2031-05-07 11:00#})
            Dim repository As New MeetingUnitOfWork(Contexts.ContextFactory)
            ' The center asks this factory for four child view models, and each answer builds one.
            ' The meeting list and protocols share the center's unit of work.
            Dim factory = New InterfaceFake(Of ViewModels.Solrotro.ISolrotroViewModelsFactory)().
                Answer("GetMeetingListViewModel", Function(a) New MeetingListViewModel(repository)).
                Answer("GetProtocolsViewModel", Function(a) New ViewModels.Common.ProtocolsViewModel(repository, User)).
                Answer("GetServiceTripsViewModel", Function(a) New ViewModels.ServiceTrips.ServiceTripsViewModel(Nothing)).
                Answer("GetTaskListViewModel", Function(a) New ViewModels.TaskManagement.TaskListViewModel(New InterfaceFake(Of Models.TaskManagement.IFlatTaskUnitOfWork)().Instance, Nothing, Nothing, Nothing))
            Dim center As New MeetingCenterViewModel(repository, factory.Instance, Services())

            ' Only the meeting's id is set, so the center must load everything else from the
            ' database itself.
            center.SelectedMeeting = New ListMeeting With {.MeetingUID = meeting.TerminUID}
            ' SpinUntil polls for up to ten seconds, and a timeout returns False, which fails the
            ' assert. Waiting for BusyOperations to reach zero as well as for the title keeps the
            ' participant check from running while a load is still counted.
            Assert.True(Threading.SpinWait.SpinUntil(Function() center.MeetingTitle = "Abnahme" AndAlso center.BusyOperations = 0, 10000))
            Dim participant = center.Participants.Single()
            ' The participant comes from the TerminKundenTeilnehmer row. Its name is the contact's
            ' Rufname and its address is the stored contact row.
            Assert.Equal(("Frau Kern", "kern@example.org"), (participant.TypeItemName, participant.EmailAddress))
        End Sub

        <Fact>
        Public Sub AlternativesCountTheirVotings()
            ' The alternative's id is fixed before the meeting exists, so the votings can point at
            ' it. Its TerminUID is set only once the meeting is stored.
            Dim alternative As New Terminalternativen With {.TerminalternativeUID = Guid.NewGuid(), .Datum = #2031-05-08 10:00#, .Endzeit = #2031-05-08 11:00#}
            ' StoreMeeting's Select runs this function first, which gives the alternative its
            ' meeting before it is returned for saving.
            Dim meeting = StoreMeeting(Function(m As Termine)
                                           alternative.TerminUID = m.TerminUID
                                           Return alternative
                                       End Function,
                                       Function(m As Termine) New TerminVotings With {.VotingUID = Guid.NewGuid(), .AlternativeUID = alternative.TerminalternativeUID, .BeschäftigungUID = Guid.NewGuid(), .Voting = 1},
                                       Function(m As Termine) New TerminVotings With {.VotingUID = Guid.NewGuid(), .AlternativeUID = alternative.TerminalternativeUID, .BeschäftigungUID = Guid.NewGuid(), .Voting = 1},
                                       Function(m As Termine) New TerminVotings With {.VotingUID = Guid.NewGuid(), .AlternativeUID = alternative.TerminalternativeUID, .BeschäftigungUID = Guid.NewGuid(), .Voting = 2})
            Dim alternatives As New MeetingAlternativesViewModel(New MeetingUnitOfWork(Contexts.ContextFactory), Services())

            alternatives.HandleSelectedMeetingChanged(New Meeting With {.MeetingUID = meeting.TerminUID})
            ' Alternatives is Nothing until it loads. Then ?.Count yields Nothing, the comparison
            ' stays Nothing and the condition reads as False, so polling continues.
            Assert.True(Threading.SpinWait.SpinUntil(Function() alternatives.Alternatives?.Count = 1, 10000))
            Dim loaded = alternatives.Alternatives.Single()
            ' Two votings of 1 and one of 2 are expected as two OK, one not OK and none maybe.
            Assert.Equal((2, 1, 0), (loaded.VotingsOk, loaded.VotingsNotOk, loaded.VotingsMaybe))
        End Sub

        <Fact>
        Public Async Function AnExternalParticipantRemovedFromASavedNewMeetingIsDeleted() As Task
            ' Each CreateParticipant call answers with a new external participant whose surname is
            ' "Gast".
            Dim guest = New InterfaceFake(Of ViewModels.MeetingManagement.Commands.ICreateExternalMeetingParticipantCommand)().Answer("CreateParticipant", Function(a) New TerminFremdteilnehmer With {.Nachname = "Gast"})
            ' Rethrowing turns any reported failure into an exception, so a failed save fails the
            ' test.
            Dim viewModel As New CreateMeetingViewModel(New MeetingUnitOfWork(Contexts.ContextFactory), User, ExceptionHandler:=New MariaDb.Rethrowing(), CreateExternalParticipantCommand:=guest.Instance)
            Await viewModel.InitializeAsync()
            viewModel.AddExternalParticipant()
            ' The first save stores the new meeting with its participant, which gives the later
            ' removal a stored row to delete.
            Await viewModel.SaveAsync()
            viewModel.RemoveSelectedParticipant()
            ' This second save must delete the removed participant's row, not only drop it from
            ' the view model.
            Await viewModel.SaveAsync()
            ' A fresh context reads the database rather than what the view model's unit of work
            ' tracks.
            Using context = Contexts.ContextFactory.Invoke()
                Assert.Empty(context.TerminFremdteilnehmerSet.Where(Function(x) x.TerminUID = viewModel.Meeting.MeetingUID).ToList())
            End Using
        End Function
    End Class
End Namespace
