' Loads the meeting center's data. Metadata is fetched on a background task, then meetings are
' loaded either unfiltered or for one linked item, and dependent child view models are initialized
' before a meeting in the current week is selected. Agenda items, participant tasks and protocols
' are reloaded separately, driven by the current selection and filter flags. IsBusy covers the
' full load, while a BusyOperations counter covers agenda loads. TryLoadMeetingData keeps loading
' until the last loaded meeting matches the latest requested one.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.Entity
Imports DevExpress.Data
Imports DevExpress.Mvvm
Imports DevExpress.Utils
Imports DevExpress.Xpo
Imports DevExpressHelpers
Imports DevExpressHelpers.VisualTree
Imports ExtensionMethods
Imports HumanResources
Imports HumanResourcesEnums
Imports InvitationsLibrary
Imports Models
Imports Models.Common.Collections
Imports Models.Documents
Imports Models.MeetingManagement
Imports Models.Sales
Imports Models.TaskManagement
Imports NodaTime
Imports Newtonsoft.Json
Imports ViewModels.TaskManagement
Imports ParticipantType = Models.MeetingManagement.ParticipantType

Namespace MeetingManagement

    Partial Public Class MeetingCenterViewModel
        Inherits AutoSaveViewModelBase
        Implements MeetingAlternativesViewModel.IAlternativesMessages

#Region "Methods"

#Region "Data Loading"

        ''' <summary>
        ''' With LinkTyp None, all meetings are loaded. Any other link type also needs LinkUID; if
        ''' LinkUID is Nothing, no meetings are loaded, but the rest of the initialization still
        ''' runs.
        ''' </summary>
        Public Async Function LoadDataAsync(Optional LinkTyp As MeetingLinkTyps = MeetingLinkTyps.None, Optional LinkUID As Guid? = Nothing) As Task

            Try

                IsBusy = True
                _services?.GetLoadingNotificationService()?.StartLoading(Me, _services?.GetLocalizationService()?.ReportProgressLoadingMetadata)
                ' LoadMetadata runs on a thread-pool task, and its results are copied into fields
                ' after the Await resumes.
                Dim Result = Await Task.Factory.StartNew(AddressOf LoadMetadata)
                _projects = Result.Projects
                _allBusinesses = Result.Businesses
                _allDepartments = Result.Departments
                Types = Result.Types
                Companies = Result.Companies
                AgendaStates = Result.AgendaStates

                If LinkTyp = MeetingLinkTyps.None Then

                    Await LoadMeetingsAsync(False, Nothing)

                ElseIf LinkTyp <> MeetingLinkTyps.None AndAlso LinkUID.HasValue Then
                    Await LoadMeetingsAsync(LinkTyp, LinkUID.Value, Nothing)
                End If

                Await ServiceTripViewModel.LoadMetaDataAsync()
                Await ReservationsViewModel.LoadMetadataAsync()

                ' The list and templates are initialized after meetings are loaded and before the
                ' nearest meeting is selected.
                Await MeetingList.InitializeAsync
                Await RtfTemplateViewModel.InitializeAsync
                Await TopRtfTemplateViewModel.InitializeAsync
                SelectNearestMeetingInCurrentWeek(Nothing)

            Catch ex As Exception
                ' A failure in any step is reported here and not rethrown. The Finally block still
                ' clears IsBusy and ends the loading notification.
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMeetingData, ex, NameOf(LoadDataAsync))
            Finally
                IsBusy = False
                _services?.GetLoadingNotificationService()?.EndLoading(Me)
            End Try

        End Function

#Region "Loading Meeting Data"

        Public Async Function LoadAgendaAsync() As Task

            Try

                ' BusyOperations is a counter, so overlapping agenda loads each add and remove
                ' one. The Finally block guarantees the decrement even when loading fails.
                BusyOperations += 1
                Tops = Await Task.Factory.StartNew(AddressOf LoadAgenda)

            Catch ex As Exception
                _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingAgenda, ex, NameOf(LoadAgendaAsync))
            Finally
                BusyOperations -= 1
            End Try

        End Function

#End Region

#Region "Load related documents"

        ''' <summary>
        ''' This is an Async Sub, so callers cannot await it or observe its exceptions.
        ''' </summary>
        Private Async Sub TrySetParticipantTasks()

            ' AndAlso binds tighter than OrElse, so this returns when participant filtering is on
            ' but no participant is selected, or when no meeting is selected.
            If _selectOnlyTasksOfSelectedParticipant AndAlso _selectedParticipant Is Nothing OrElse _selectedMeeting Is Nothing Then Return

            Await ParticipantTasks.LoadTasks(TaskListViewModel.TaskLinkTyp.Meeting, _meeting.MeetingUID)

            If _selectOnlyTasksOfSelectedParticipant Then
                ' If TypeItemUID is Nothing, tasks are compared against Guid.Empty.
                Dim participantId = If(_selectedParticipant?.TypeItemUID, Guid.Empty)
                ' Only Employee and CustomerContact participants can filter tasks; any other type
                ' clears the list.
                Select Case _selectedParticipant.Type

                    Case ParticipantType.Employee
                        ParticipantTasks.SetVisibleTasks(Function(s) s.EditorUID.HasValue AndAlso s.EditorUID.Value = participantId)

                    Case ParticipantType.CustomerContact
                        ParticipantTasks.SetVisibleTasks(Function(s) s.CustomerContactPersonId.HasValue AndAlso s.CustomerContactPersonId.Value = participantId)

                    Case Else
                        ParticipantTasks.ClearTasks()


                End Select
            End If

        End Sub

        Private Async Sub TryLoadProtocols()

            If Not IsMeetingSelected Then Return

            ' _loadAllProtocols takes priority over _protocolLinkTyp and loads protocols for the
            ' meeting and all of its TOPs at once.
            If _loadAllProtocols Then
                ' Union merges the TOP ids with the meeting id and drops duplicates.
                Dim LinkUIDs = _tops.Select(Function(s) s.TopUID).Union({_meeting.MeetingUID})
                Await ProtocolsViewModel.LoadProtocolsAsync({ProtokollLinkTypen.ENTRY_Meeting, ProtokollLinkTypen.ENTRY_TOP}, LinkUIDs)
                Exit Sub
            End If

            Select Case _protocolLinkTyp

                Case ProtokollLinkTypen.ENTRY_TOP
                    If _loadAllAgendaProtocols Then
                        Await ProtocolsViewModel.LoadProtocolsAsync(ProtokollLinkTypen.ENTRY_TOP, _tops.Select(Function(s) s.TopUID))
                    Else
                        ' Without a selected TOP, the list is cleared so that protocols of a
                        ' previously selected TOP are not shown.
                        If _selectedTop Is Nothing Then

                            ProtocolsViewModel.ClearProtocols()

                        Else
                            Await ProtocolsViewModel.LoadProtocolsAsync(ProtokollLinkTypen.ENTRY_TOP, _selectedTop.TopUID)
                        End If
                    End If
                Case ProtokollLinkTypen.ENTRY_Meeting
                    Await ProtocolsViewModel.LoadProtocolsAsync(ProtokollLinkTypen.ENTRY_Meeting, _meeting.MeetingUID)

            End Select

        End Sub

#End Region

#End Region

        Private Async Sub TryLoadMeetingData(meetingId As Guid)

            ' The request is recorded before the _isLoading check, so a loop that is already
            ' running picks up the newer id.
            _lastRequestMeetingId = meetingId

            If _isLoading Then Exit Sub

            Dim lastLoaded = Guid.Empty

            Dim targetMeetingUID = _lastRequestMeetingId

            ' For example, meeting A starts loading, then B and C are requested while it awaits.
            ' After A finishes, the target becomes C, so C is loaded and B is skipped. The loop
            ' then ends because the target stays C.
            Do Until lastLoaded = targetMeetingUID

                lastLoaded = _lastRequestMeetingId
                Await LoadMeetingAsync(lastLoaded)
                targetMeetingUID = _lastRequestMeetingId

            Loop

        End Sub

#End Region

    End Class

End Namespace
