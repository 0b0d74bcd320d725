' Declares an abstract contract for copying participants and MeetingTop entries from a source id
' to a target id, with settable collections and clear and save steps that subclasses implement.
Imports Models.MeetingManagement

Namespace MeetingManagement.Commands
    Public MustInherit Class CopyMeetingDataExecutor

        Public Property Participants As IEnumerable(Of Participant)

        Public Property Tops As IEnumerable(Of MeetingTop)

        Public MustOverride Function CopyParticipantsAsync(sourceId As Guid, targetId As Guid) As Threading.Tasks.Task

        Public MustOverride Function CopyTopsAsync(sourceId As Guid, targetId As Guid) As Threading.Tasks.Task

        Public MustOverride Sub Clear()

        ''' <summary>
        ''' The two flags choose whether participants, Tops or both are saved; this class gives no
        ''' behaviour for either.
        ''' </summary>
        Public MustOverride Function SaveDataAsync(participants As Boolean, tops As Boolean) As Threading.Tasks.Task

    End Class
End Namespace
