' Loads meetings into MeetingList and adds or edits a selected participant's tasks through
' ParticipantTasks, keeping that participant's NumberOfTasks in step. Every failure goes to the
' exception handler obtained from _services, along with a localized message and the method name.
' Task operations toggle the IsBusy flag, while meeting loads raise and lower the BusyOperations
' counter. Once a linked load has run, ReloadMeetings repeats it with the stored link type and
' UID.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports DocumentManagement
Imports Enums
Imports GeneralHelpers
Imports GeneralModels.Utils
Imports HumanResources
Imports HumanResourcesEnums
Imports MeetingManagement
Imports Models.Enums
Imports ViewModels.ProjectManagement
Imports ViewModels.MeetingManagement.MeetingAlternativesViewModel
Imports NodaTime

#End Region 'Imports

Namespace MeetingManagement

Partial Public Class MeetingCenterViewModel
    Inherits AutoSaveViewModelBase
    Implements IAlternativesMessages

#Region "Methods"

    ''' <summary>
    ''' When a task is selected and fullCopy is True, that task is duplicated; otherwise a new task
    ''' is built from GetNewParticipantTaskData. The method returns without doing anything if the
    ''' participant, the meeting or the create command is Nothing.
    ''' </summary>
    Public Async Function AddParticipantTaskAsync(Optional fullCopy As Boolean = True) As Task

        If _selectedParticipant Is Nothing OrElse _meeting Is Nothing OrElse _createTaskCommand Is Nothing Then Exit Function
        Try
            If (ParticipantTasks.IsTaskSelected AndAlso fullCopy) Then
                Await ParticipantTasks.DuplicateTaskAsync()
            Else
                IsBusy = True
                Await ParticipantTasks.CreateTaskAsync(GetNewParticipantTaskData())
                ' The count is bumped by one here instead of being recounted from the task list.
                _selectedParticipant.NumberOfTasks += 1
            End If


        Catch ex As Exception
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorCreatingTask, ex, "AddParticipantTaskAsync")
        Finally
            ' Runs on success and on failure, so a thrown exception cannot leave IsBusy set.
            IsBusy = False
        End Try
    End Function

    Public Async Function EditParticipantTaskAsync() As Task

        If ParticipantTasks.SelectedTask Is Nothing Then Exit Function

        Try

            IsBusy = True
            Await ParticipantTasks.EditSelectedTaskAsync()
            ' After the edit, the tasks are refreshed and NumberOfTasks is taken from the
            ' refreshed list.
            TrySetParticipantTasks()
            _selectedParticipant.NumberOfTasks = ParticipantTasks.Tasks.Count

        Catch ex As Exception
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorCreatingTask, ex, "EditParticipantTaskAsync")
        Finally
            IsBusy = False
        End Try
    End Function

    Public Async Function LoadMeetingsAsync(Optional WithFilters As Boolean = True, Optional selectMeetingWeekOrientationDay As Date? = Nothing) As System.Threading.Tasks.Task

        Try

            ' A counter rather than a flag lets loads overlap: with two running it is 2, and it
            ' drops back to 0 only after both have reached Finally.
            BusyOperations += 1

            Dim selectedMeetingUID As Guid? = _selectedMeeting?.MeetingUID

            Await MeetingList.LoadMeetingsAsync()
            SelectNearestMeetingInCurrentWeek(selectMeetingWeekOrientationDay)

        Catch ex As Exception
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMeetingData, ex, "LoadMeetingsAsync")
        Finally

            BusyOperations -= 1
        End Try
    End Function


    Public Async Function LoadMeetingsAsync(LinkTyp As MeetingLinkTyps, LinkUID As Guid, Optional selectMeetingWeekOrientationDay As Date? = Nothing) As System.Threading.Tasks.Task

        Try

            BusyOperations += 1

            ' These values are remembered so that ReloadMeetings can repeat this linked load
            ' later.
            _linkTyp = LinkTyp
            _linkUID = LinkUID
            _hasLinks = True

            Dim selectedMeetingUID As Guid? = _selectedMeeting?.MeetingUID

            Await MeetingList.LoadMeetingsAsync(LinkTyp, LinkUID)
            SelectNearestMeetingInCurrentWeek(selectMeetingWeekOrientationDay)

        Catch ex As Exception
            _services?.GetExceptionHandler()?.HandleException(_services?.GetLocalizationService()?.ErrorLoadingMeetingData, ex, "LoadMeetingsAsync")
        Finally

            BusyOperations -= 1
        End Try
    End Function

    ''' <summary>
    ''' The choice of overload depends on _hasLinks, which only the linked overload sets.
    ''' </summary>
    Public Async Function ReloadMeetings(Optional selectMeetingWeekOrientationDay As Date? = Nothing) As System.Threading.Tasks.Task
        If _hasLinks Then
            Await LoadMeetingsAsync(_linkTyp, _linkUID, selectMeetingWeekOrientationDay)
        Else
            Await LoadMeetingsAsync(True, selectMeetingWeekOrientationDay)
        End If
    End Function

#End Region 'Methods

End Class


End Namespace
