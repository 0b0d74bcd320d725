' Data access for reminders: reading reminders and done states, deleting a reminder, setting a new
' remind time, and updating meeting, task and task action states. Task states use state Guids,
' while task actions take an Integer state.
Imports Models.Reminders

Namespace Reminders

Public Interface IRemindersDataAccess

    Function GetReminders() As IEnumerable(Of Reminder)

    ''' <summary>
    ''' Maps each StatuswerteTypen value to the state Guid that counts as done.
    ''' </summary>
    Function GetDoneStates() As Dictionary(Of HumanResourcesEnums.StatuswerteTypen, Guid)

    Sub DeleteReminder(ByVal reminder As Reminder)

    ''' <summary>
    ''' The time is nullable, so Nothing is an accepted value.
    ''' </summary>
    Sub SetNewRemindTime(ByVal reminder As Reminder, ByVal time As Date?)

    Sub SetMeetingState(ByVal meetingUID As Guid, ByVal stateUID As Guid)

    Sub SetTaskState(ByVal taskUID As Guid, ByVal stateUID As Guid)

    Sub SetTaskActionState(ByVal actionUID As Guid, state As Integer)

    ''' <summary>
    ''' Resolves a task action's Guid to the Guid of the task that owns it.
    ''' </summary>
    Function GetActionTaskUID(ByVal actionUID As Guid) As Guid

End Interface

End Namespace
