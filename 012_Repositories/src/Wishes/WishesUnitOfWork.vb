' Groups the wish-related repositories behind one unit of work and combines their pending changes
' into a single save. The constructor hands the same context factory to all five repositories, and
' each of them creates its own contexts for reads. SaveChanges opens one context and lets the
' availabilities, wishes and events repositories stage their changes on it. It then commits them
' with a single context save and clears those repositories' pending state.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports LiteDB
Imports Models.Agents
Imports Models.Wishes
Imports Models.Employments
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports System.Linq.Expressions
Imports TableDependency.SqlClient
Imports TableDependency.SqlClient.Base.EventArgs
Imports Models.Repositories
Imports System.Runtime.CompilerServices
Imports Models.Feeds
Imports Models.Events
Imports Models.Users
Imports IEmploymentsRepository = Models.Wishes.IEmploymentsRepository

Namespace Wishes

    Public Class WishesUnitOfWork
        Implements IWishesUnitOfWork

        Private _availabilities As AvailabilitiesRepository
        Private _employments As EmploymentsRepository
        Private _events As Events.EventsRepository
        Private _types As WishtypesRepository
        Private _wishes As WishesRepository

        ''' <summary>
        ''' Kept for SaveChanges, which needs one context shared by the writing repositories.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public ReadOnly Property Availabilities As IAvailabilitiesRepository Implements IWishesUnitOfWork.Availabilities
            Get
                Return _availabilities
            End Get
        End Property

        Public ReadOnly Property Employments As IEmploymentsRepository Implements IWishesUnitOfWork.Employments
            Get
                Return _employments
            End Get
        End Property

        Public ReadOnly Property Events As IEventsRepository Implements IWishesUnitOfWork.Events
            Get
                Return _events
            End Get
        End Property

        Public ReadOnly Property Types As IWishtypesRepository Implements IWishesUnitOfWork.Types
            Get
                Return _types
            End Get
        End Property

        Public ReadOnly Property Wishes As IWishesRepository Implements IWishesUnitOfWork.Wishes
            Get
                Return _wishes
            End Get
        End Property

#Region "Constructor"

        Public Sub New(contextFactory As Func(Of Entities))

            _contextFactory = contextFactory
            _availabilities = New AvailabilitiesRepository(contextFactory)
            _employments = New EmploymentsRepository(contextFactory)
            _events = New Events.EventsRepository(contextFactory)
            _types = New WishtypesRepository(contextFactory)
            _wishes = New WishesRepository(contextFactory)

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Resets pending changes in the events, availabilities and wishes repositories only;
        ''' employments and types are not touched here.
        ''' </summary>
        Public Sub ClearChanges() Implements IWishesUnitOfWork.ClearChanges

            _events.ClearChanges()
            _availabilities.ClearChanges()
            _wishes.ClearChanges()

        End Sub

        Public Sub SaveChanges() Implements IWishesUnitOfWork.SaveChanges

            Using context As Entities = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps it open across the staging calls and the
                ' final save, rather than letting Entity Framework open and close it for each
                ' operation.
                context.Database.Connection.Open()

                _availabilities.SaveChanges(context)
                _wishes.SaveChanges(context)
                _events.SaveChanges(context)

                ' One SaveChanges call persists everything staged by the three repositories. If it
                ' throws, ClearChanges below is skipped and the pending changes remain for another
                ' attempt or an explicit ClearChanges.
                context.SaveChanges()
                ClearChanges()
            End Using

        End Sub

#End Region


    End Class

End Namespace
