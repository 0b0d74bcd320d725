' Gathers the service-trip, participant, employment, state, category, group and meeting
' repositories behind one interface, all built from the same context factory. Only the
' service-trip and participant repositories take part in saving and clearing. SaveChanges creates
' a fresh context, has those two repositories stage their pending changes into it, commits, and
' then clears their pending changes.
Option Strict On
Option Explicit On
Imports Lorvator.DataModels.HumanResources
Namespace ServiceTrips
Public Class ServiceTripUnitOfWork
    Implements Models.ServiceTrips.IServiceTripUnitOfWork

    Private _serviceTrips As ServiceTripsRepository

    Private _participants As ServiceTripParticipantsRepository

    Private _employments As Repositories.Employees.EmploymentsRepository

    Private _states As Repositories.Common.StatesRepository

    Private _categories As Repositories.Common.CategoriesRepository

    Private _groups As Repositories.Common.GroupsRepository

    Private _meetings As Repositories.MeetingManagement.MeetingsRepository

    Public ReadOnly Property ServiceTrips As Models.ServiceTrips.IServiceTripsRepository Implements Models.ServiceTrips.IServiceTripUnitOfWork.ServiceTrips
        Get
            Return _serviceTrips
        End Get
    End Property

    Public ReadOnly Property Participants As Models.ServiceTrips.IServiceTripParticipantsRepository Implements Models.ServiceTrips.IServiceTripUnitOfWork.Participants
        Get
            Return _participants
        End Get
    End Property

    Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements Models.ServiceTrips.IServiceTripUnitOfWork.Employments
        Get
            Return _employments
        End Get
    End Property

    Public ReadOnly Property States As Models.Common.IStatesRepository Implements Models.ServiceTrips.IServiceTripUnitOfWork.States
        Get
            Return _states
        End Get
    End Property

    Public ReadOnly Property Categories As Models.Common.ICategoriesRepository Implements Models.ServiceTrips.IServiceTripUnitOfWork.Categories
        Get
            Return _categories
        End Get
    End Property

    Public ReadOnly Property Groups As Models.Common.IGroupsRepository Implements Models.ServiceTrips.IServiceTripUnitOfWork.Groups
        Get
            Return _groups
        End Get
    End Property

    Public ReadOnly Property Meetings As Models.MeetingManagement.IMeetingsRepository Implements Models.ServiceTrips.IServiceTripUnitOfWork.Meetings
        Get
            Return _meetings
        End Get
    End Property


    ''' <summary>
    ''' Resets only the two repositories that are saved. The other five are not touched here.
    ''' </summary>
    Public Sub ClearChanges() Implements Models.ServiceTrips.IServiceTripUnitOfWork.ClearChanges
        _serviceTrips.ClearChanges()
        _participants.ClearChanges()
    End Sub

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Throws before any repository is built if the factory is missing. Each of the seven
    ''' repositories gets the same factory, so they all create contexts the same way.
    ''' </summary>
    Sub New(ContextFactory As Func(Of Entities))
        If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
        _contextFactory = ContextFactory
        _serviceTrips = New ServiceTripsRepository(_contextFactory)
        _participants = New ServiceTripParticipantsRepository(_contextFactory)
        _employments = New Employees.EmploymentsRepository(_contextFactory)
        _states = New Common.StatesRepository(_contextFactory)
        _categories = New Common.CategoriesRepository(_contextFactory)
        _groups = New Common.GroupsRepository(_contextFactory)
        _meetings = New MeetingManagement.MeetingsRepository(_contextFactory)
    End Sub

    ''' <summary>
    ''' The steps run in order: open, stage, commit, clear. If the commit throws, ClearChanges is
    ''' skipped, so the pending changes stay in the repositories. The Using block still disposes the
    ''' context.
    ''' </summary>
    Public Sub SaveChanges() Implements Models.IRepository.SaveChanges
        Using context = _contextFactory()
            ' Opening the connection explicitly keeps one connection open through both staging and
            ' commit, instead of letting each operation open and close its own.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages service trips, then participants, into the caller's context. It neither commits nor
    ''' clears, so a caller using this overload must call context.SaveChanges and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        _serviceTrips.SaveChanges(context)
        _participants.SaveChanges(context)
    End Sub
End Class
End Namespace
