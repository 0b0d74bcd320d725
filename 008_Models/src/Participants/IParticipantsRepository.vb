' Declares participant storage where participants are staged with Add, MarkAsChanged and Delete
' and read back per owning object, given as a ParticipantObjectTyp plus an id; the data component
' exposes the repository.
Imports HumanResourcesEnums

Namespace Participants
    Public Interface IParticipantsDataComponent
        ReadOnly Property Participants As IParticipantsRepository
    End Interface

    Public Interface IParticipantsRepository
        Inherits IRepository

        Sub Add(participant As Participant)
        Sub MarkAsChanged(participant As Participant)
        Sub Delete(participant As Participant)

        Function GetParticipants(objectTyp As ParticipantObjectTyp, objectId As Guid) As IList(Of Participant)
    End Interface
End Namespace
