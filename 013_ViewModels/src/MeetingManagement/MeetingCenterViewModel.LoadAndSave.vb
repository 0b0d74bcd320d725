' Loads a meeting with all its attached data and saves it again, for a meeting view model that
' auto-saves. Loading fetches the core meeting data on a worker thread, then fills each
' sub-view-model (notes, polls, documents, trips, reservations, lists, reminders, mails, posts) in
' turn before checking protocols and the leader. Both loading and saving raise BusyOperations for
' their duration and lower it in a Finally block. Saving clears the change flags and the
' deleted-meetings list only after SaveData has finished without error. Delegate types for the
' class's selection, navigation and load notifications are declared at the end.
Imports Models
Imports Models.Common
Imports Models.DocumentManagement
Imports Models.Enums
Imports Models.MeetingManagement
Imports HumanResourcesEnums
Imports ViewModels.CollectionViewModel
Imports ViewModels.DocumentManagement
Imports System.Linq.Expressions
Imports ViewModels.MeetingManagement
Imports ParticipantType = Models.MeetingManagement.ParticipantType


Namespace MeetingManagement

  Partial Public Class MeetingCenterViewModel
    Inherits AutoSaveViewModelBase
    Implements MeetingAlternativesViewModel.IAlternativesMessages

#Region "Load"


    ''' <summary>
    ''' Marks the view model as loading, so that code checking _isLoading can tell loaded values
    ''' from user edits, and starts a loading notice that the Finally block always ends.
    ''' </summary>
    Private Async Function LoadMeetingAsync(meetingId As Guid) As Task
      Try
        _isLoading = True
        BusyOperations += 1
        _services?.GetLoadingNotificationService()?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingMeetings)
        Dim currentUserId = _services?.GetEnvironmentProvider()?.GetUserEmploymentId()
        If Not currentUserId.HasValue Then
          ' Leaving here without a current user still runs Finally, so the busy count and loading
          ' notice are reset.
          Return
        End If
        ' GetMeetingData runs on a worker thread; its meeting, participants and tops are then
        ' assigned after the Await.
        Dim data = Await Task.Factory.StartNew(Function()
                                                 Return GetMeetingData(meetingId)
                                               End Function)
        Meeting = data.Meeting
        Participants = data.Participants

        ' A user can appear more than once. The entry with the highest Solrotro level wins, and
        ' the result is Nothing if the user is not a participant.
        UserParticipant = Participants.Where(Function(s) s.Type = ParticipantType.Participant AndAlso s.TypeItemUID = currentUserId.Value).
                                           OrderByDescending(Function(s) HumanResourcesEnums.Hierarchies.Solrotro.GetLevel(s.ParticipationType)).FirstOrDefault()
        Tops = data.Tops
        ' The sub-loads are awaited one after another; if one throws, the later ones are skipped
        ' and the error goes to the exception handler.
        Await NotesViewModel.LoadNotesAsync(NotizenLinkTypen.Meeting, meetingId, Nothing)

        Await PollsViewModel.LoadPollsAsync(meetingId)

        Await DocumentsViewmodel.LoadDocumentsAsync(AnhangLinkTypen.Meeting, meetingId)
        Await ServiceTripViewModel.LoadServiceTripsAsync(DienstfahrtLinkTypen.Meeting, meetingId)
        Await ReservationsViewModel.LoadReservationsAsync(Rooms.RoomReservationLinkTyp.Meeting, meetingId)
        Await ListsViewModel?.LoadListsAsync(TreeListLinkTyp.Meeting, meetingId)
        Await RemindingsViewModel.LoadRemindingsAsync(NotificationLinkTyp.Meeting, meetingId)
        Await Mails.LoadDataAsync(MailLinkTypen.Meeting, meetingId)
        Await Posts.LoadPostsAsync(Models.Posts.PostLinkType.Meeting, meetingId, currentUserId.Value)
        ' These run only after every sub-view-model has loaded.
        TryLoadProtocols()
        CheckMeetingHasLeader()
        OnMeetingDataLoaded()
      Catch ex As Exception
        _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMeetingData, ex, NameOf(LoadMeetingAsync))
      Finally
        _isLoading = False
        BusyOperations -= 1
        _services?.GetLoadingNotificationService()?.EndLoading(Me)
      End Try
    End Function

    ''' <summary>
    ''' Being an Async Sub, this cannot be awaited by its callers, who get no signal when the
    ''' reservation has loaded.
    ''' </summary>
    Private Async Sub TryLoadReservation(reservationId As Guid)
      Await ReservationsViewModel.LoadReservationAsync(reservationId)
    End Sub

#End Region


#Region "Save"

    Public Async Function SaveDataAsync() As Task
      Try
        BusyOperations += 1
        ' The leader check runs before SaveData starts on a worker thread.
        CheckMeetingHasLeader()
        Await Task.Factory.StartNew(AddressOf SaveData)
        ' This is reached only if SaveData did not throw; after a failure the deleted list and all
        ' change flags stay set, so the data still counts as changed.
        _deletedMeetings.Clear()
        NotesViewModel.HasChanges = False
        PollsViewModel.HasChanges = False
        HasChanges = False
        DocumentsViewmodel.HasChanges = False
      Catch ex As Exception
        _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorSavingData, ex, NameOf(SaveDataAsync))
      Finally
        BusyOperations -= 1
      End Try
    End Function

#End Region

#Region "Sub ViewModels"

#End Region

    Public Delegate Sub SelectTopEventHandler(sender As Object, top As MeetingTop)

    Public Delegate Sub GoToDateEventHandler(sender As Object, day As Date)

    Public Delegate Sub MeetingChangingEventHandler()

    Public Delegate Sub MeetingChangedEventHandler()

    Public Delegate Sub MeetingDataLoadedEventHandler(sender As Object)

#Region "Absences"

#End Region

#Region "ToDos"

#End Region


  End Class

End Namespace
