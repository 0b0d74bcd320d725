' Manages the agenda items (tops) of the selected meeting, starts room reservations prefilled from
' the current meeting, and creates new meetings that are then reloaded and selected. The agenda
' methods share one sequence: build a MeetingTop, get its id from the repository on a worker task,
' add it to both the repository and the local _tops list, select it, set HasChanges and call
' OnSaveChanges. The agenda and meeting methods catch exceptions and pass them to the exception
' handler from _services with a localized message. CreateMeetingAsync keeps IsBusy set while it
' runs.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Threading.Tasks
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Models.MeetingManagement
Imports Models.MeetingManagement.Extensions
Imports Models.Messages
Imports Models.Rooms
Imports NodaTime
Imports ViewModels.Rooms


Namespace MeetingManagement

    Partial Public Class MeetingCenterViewModel
        Inherits AutoSaveViewModelBase
        Implements MeetingAlternativesViewModel.IAlternativesMessages


#Region " Subklasse: MeetingItemViewModel"

#End Region


#Region " Subklasse: MyMessageAlternativesViewModel"


#End Region


#Region " Subklasse: MeetingCategories"


#End Region


#Region " Subklasse: CategoryItemViewModel"


#End Region


#Region " Subklasse: GroupItemViewModel"


#End Region


#Region " Subklasse: StateItemViewModel"


#End Region


#Region "Private Methods"

#End Region

#Region "Tops"

#Region "Events"

#End Region


#Region "Properties"

#End Region


#Region "Methods"

        ''' <summary>
        ''' Adds a top beside the selected one, under the same parent. With no selection, parentUID
        ''' is Nothing, so the new top goes to the root level (Guid.Empty). The method returns
        ''' silently when no user employment id is available.
        ''' </summary>
        Public Async Function AddTopAsync() As Task
            Try

                Dim userUID = _services?.GetEnvironmentProvider()?.GetUserEmploymentId
                If Not userUID.HasValue Then Exit Function
                Dim parentUID = _selectedTop?.ParentUID
                ' Finds the highest SortId among the top's siblings so the new top goes to the
                ' end. For siblings with SortIds 1, 2 and 5, the new top gets 6. With no siblings,
                ' FirstOrDefault yields the default, so the first top gets 1.
                Dim maxSortId = _tops.Where(Function(t) t.ParentUID = If(parentUID, Guid.Empty)).
                                Select(Function(t) t.SortId).
                                OrderByDescending(Function(s) s).
                                FirstOrDefault
                ' Copies the colour and state from the selected top. With no selection, it falls
                ' back to -1 and TerminAgendaStatus.Normal.
                Dim color = If(_selectedTop?.Color, -1)
                Dim status = If(_selectedTop?.State, TerminAgendaStatus.Normal)
                Dim newTop As New MeetingTop With {.Color = color,
                                                    .CreatedAt = Date.Now,
                                                    .CreatorUID = userUID.Value,
                                                    .MeetingUID = _selectedMeeting.MeetingUID,
                                                    .ParentUID = If(parentUID.HasValue, parentUID.GetValueOrDefault, Guid.Empty),
                                                    .SortId = maxSortId + 1,
                                                    .State = status,
                                                    .Title = "Neuer Agendapunkt"}
                ' The id comes from the repository on a worker task. It is set before the item
                ' reaches the repository and the list.
                Dim createdTopUID = Await Task.Factory.StartNew(Function() _repository.Tops.GetNewUniqueId())
                newTop.TopUID = createdTopUID
                _repository.Tops.Add(newTop)
                _tops.Add(newTop)
                ' Goes through the SelectedTop property rather than the field, so the new top is
                ' selected in the same way as a user selection.
                SelectedTop = newTop
                HasChanges = True
                OnSaveChanges()

            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorAddingAgendaTop, ex, NameOf(AddTopAsync))
            End Try
        End Function

        ''' <summary>
        ''' Adds a child of the selected top and does nothing when no top is selected. Unlike
        ''' AddTopAsync, it does not set State, so the child keeps MeetingTop's default state
        ''' instead of the parent's.
        ''' </summary>
        Public Async Function AddSubTopAsync() As Task
            If _selectedTop Is Nothing Then Exit Function
            Dim userUID = _services?.GetEnvironmentProvider()?.GetUserEmploymentId
            If Not userUID.HasValue Then Exit Function
            Try
                ' Only the selected top's own children count here, so numbering restarts at 1
                ' under a parent that has no children yet.
                Dim maxSortId = _tops.Where(Function(t) t.ParentUID = _selectedTop.TopUID).
                                Select(Function(t) t.SortId).
                                OrderByDescending(Function(s) s).
                                FirstOrDefault
                Dim newSubTop As New MeetingTop With {.Color = If(_selectedTop?.Color, -1),
                                                             .CreatedAt = Date.Now,
                                                             .CreatorUID = userUID.Value,
                                                             .MeetingUID = _selectedMeeting.MeetingUID,
                                                             .ParentUID = _selectedTop.TopUID,
                                                             .SortId = maxSortId + 1,
                                                             .Title = "Neuer Agendapunkt"}
                Dim createdTopUID = Await Task.Factory.StartNew(Function() _repository.Tops.GetNewUniqueId())
                newSubTop.TopUID = createdTopUID
                _repository.Tops.Add(newSubTop)
                _tops.Add(newSubTop)
                SelectedTop = newSubTop
                HasChanges = True
                OnSaveChanges()

            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorAddingAgendaTop, ex, NameOf(AddSubTopAsync))
            End Try
        End Function

        Public Async Function DeleteSelectedTopAsync() As Task
            If _selectedTop Is Nothing Then Exit Function
            Try
                ' Removes the protocols linked to this top before the top itself is deleted.
                Me.ProtocolsViewModel.RemoveAllProtocols(ProtokollLinkTypen.Top, _selectedTop.TopUID)
                ' DeleteTop runs on a worker task and returns the tops it removed. That list is
                ' then taken out of the local collection so _tops matches the repository.
                Dim deletedTops As List(Of MeetingTop) = Await Task.Factory.StartNew(Function() DeleteTop(_selectedTop))
                _tops.RemoveAll(deletedTops)
                ' Selection moves to the first remaining top, or to Nothing when the list is now
                ' empty.
                SelectedTop = _tops.FirstOrDefault
                HasChanges = True
                OnSaveChanges()
            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorDeletingAgendaTop, ex, NameOf(DeleteSelectedTopAsync))
            End Try

        End Function

#End Region

#End Region

#Region "Reservations"

#Region "Events"

#End Region

#Region "Properties"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Builds a reservation preset from the current meeting's customer, begin and end, with a
        ''' fresh Guid and a localized title. It then hands the preset to ReservationsViewModel to
        ''' create the reservation.
        ''' </summary>
        Public Async Function AddRoomReservation() As Task
            Dim newReservation = New RoomReservationPresets With {.CustomerId = _meeting.CustomerUID,
                                                                     .From = _meeting.Begin,
                                                                     .Id = Guid.NewGuid,
                                                                     .MeetingId = _meeting.MeetingUID,
                                                                     .Until = _meeting.End,
                                                                    .Title = _services?.GetLocalizationService()?.NewReservation}
            ReservationsViewModel.CreateReservationAsync(newReservation)
        End Function


#End Region

#End Region


#Region "Meetings"

#Region "Properties"
#End Region

#Region "Methods"

        ''' <summary>
        ''' Chooses one of three ways to create the meeting. An explicit MeetingPreset is used
        ''' first, then the preset from GetCurrentMeetingPreset. Failing both, CreateMeeting returns
        ''' only an id, and the meeting is then loaded from the repository. Each early Exit Function
        ''' still runs the Finally block, so IsBusy is always cleared.
        ''' </summary>
        Public Async Function CreateMeetingAsync() As Task
            If Not CanCreateMeeting Then Exit Function
            Try
                Dim createdMeeting As Meeting
                IsBusy = True
                If MeetingPreset IsNot Nothing Then
                    createdMeeting = _createMeetingCommand?.QuickCreateMeeting(MeetingPreset)
                Else
                    Dim preset = GetCurrentMeetingPreset()
                    If preset Is Nothing Then
                        Dim createdMeetingUID = _createMeetingCommand?.CreateMeeting
                        If Not createdMeetingUID.HasValue Then Exit Function
                        createdMeeting = _repository.Meetings.GetMeeting(createdMeetingUID.Value)
                    Else
                        createdMeeting = _createMeetingCommand?.QuickCreateMeeting(preset)
                    End If
                End If
                If createdMeeting Is Nothing Then Exit Function
                Await MeetingList.LoadFilterAsync()
                ' If the new meeting lies within the current filter range, a plain reload is
                ' enough. Otherwise FilterUntil is moved to the later of its begin and end so the
                ' meeting appears in the list. For example, with FilterUntil on the 10th and a
                ' meeting ending on the 12th, FilterUntil becomes the 12th.
                If createdMeeting.Begin <= MeetingList.FilterUntil AndAlso createdMeeting.End <= MeetingList.FilterUntil Then
                    Await ReloadMeetings()
                Else
                    MeetingList.FilterUntil =
                        {createdMeeting.Begin, createdMeeting.End}.Max
                    Await ReloadMeetings(MeetingList.FilterUntil)
                End If

                ' Selects the created meeting in the reloaded list. If it is not found there, the
                ' first meeting is selected instead.
                SelectedMeeting = If(MeetingList.Meetings?.FirstOrDefault(Function(m) m.MeetingUID = createdMeeting.MeetingUID),
                                     MeetingList.Meetings?.FirstOrDefault)
                ' Moves the view to the selected meeting's start time.
                If SelectedMeeting IsNot Nothing Then OnGoToDate(_selectedMeeting.StartTime)
                ' FilterUntil may have been changed through MeetingList, so the change is
                ' announced here for bindings to this view model.
                OnPropertyChanged(NameOf(FilterUntil))

            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMeetingData, ex, NameOf(CreateMeetingAsync))

            Finally
                IsBusy = False
            End Try

        End Function

#End Region

#End Region


    End Class

End Namespace
