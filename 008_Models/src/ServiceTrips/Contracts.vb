' Declares data access for service trips: data components exposing the trip and participant
' repositories, a unit of work bundling them with employments, states, categories, groups and
' meetings, and the participant repository itself. Participants are staged with Add, MarkAsChanged
' and Delete and read per trip.
Imports Models.Employees
Imports Models.Common
Imports Models.MeetingManagement
Imports System.Collections.Generic
Imports Models.Repositories

Namespace ServiceTrips
    Public Interface IServiceTripsDataComponent
        ReadOnly Property ServiceTrips As IServiceTripsRepository
    End Interface

    Public Interface IServiceTripsParticipantsDataComponent
        ReadOnly Property ServiceTripParticipants As IServiceTripParticipantsRepository
    End Interface

    Public Interface IServiceTripUnitOfWork
        Inherits IRepository

        ReadOnly Property ServiceTrips As IServiceTripsRepository
        ReadOnly Property Participants As IServiceTripParticipantsRepository
        ReadOnly Property Employments As IEmploymentsRepository
        ReadOnly Property States As IStatesRepository
        ReadOnly Property Categories As ICategoriesRepository
        ReadOnly Property Groups As IGroupsRepository
        ReadOnly Property Meetings As IMeetingsRepository


    End Interface

    ''' <summary>
    ''' Declares its own ClearChanges and SaveChanges, while the unit of work takes whatever it
    ''' offers beyond its properties from IRepository.
    ''' </summary>
    Public Interface IServiceTripParticipantsRepository

        Sub Add(participant As ServiceTripParticipant)
        Sub Delete(participant As ServiceTripParticipant)
        Sub MarkAsChanged(participant As ServiceTripParticipant)
        Sub ClearChanges()

        Sub SaveChanges()

        Function GetTripParticipants(tripId As Guid) As IEnumerable(Of ServiceTripParticipant)

    End Interface

End Namespace
