' Puts protocols, employments and meeting participants behind one unit of work.
Imports Models.Common
Imports Models.MeetingManagement
Imports Models.Employees

Namespace Common
    Public Interface IProtocolsUnitOfWork

        ReadOnly Property Protocols As IProtocolsRepository
        ReadOnly Property Employment As IEmploymentsRepository

        ReadOnly Property Participants As IParticipantsRepository

    End Interface
End Namespace
