Imports Lorvator.DataModels.HumanResources

Imports Models.Assignment
Imports Models.Infoboard
Imports Models.Repositories
Imports Models.TaskManagement
Imports Repositories.Assignments
Imports Repositories.TaskManagement

Namespace Infoboard
    ''' <summary>
    ''' Provides access to the infoboard data model repositories.
    ''' </summary>
    Public Class InfoboardUnitOfWork
        Implements Models.Infoboard.IInfoboardUnitOfWork

        Private _absences As AbsencesRepository
        Private _departments As Repositories.Assignments.DepartmentsRepository
        Private _employees As EmployeesRepository
        Private _events As EventsRepository
        Private _eventTops As EventTopsRepository
        Private _infoItems As IInfoItemsRepository
        Private _loginCodes As LoginCodesRepository
        Private _plans As PlansRepository
        Private _presences As PresencesRepository
        Private _reservations As ReservedResourcesRepository
        Private _states As Repositories.Common.StatesRepository
        Private _tasks As TasksRepository
        Private _taskHistories As Repositories.TaskManagement.HistoryEntriesRepository

        ''' <summary>
        ''' The factory is kept so SaveChanges and IsDataSourceAvailable can each create a
        ''' short-lived context of their own. No context is held between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

#Region "Data Repositories"

        ''' <summary>
        ''' Gets the data access object for <see cref="Models.Infoboard.Absence"/> items.
        ''' </summary>
        Public ReadOnly Property Absences As IGenericReadOnlyRepository(Of Models.Infoboard.Absence, Guid) Implements IInfoboardUnitOfWork.Absences
            Get
                Return _absences
            End Get
        End Property

        ''' <summary>
        ''' Gets the data access object for department items.
        ''' </summary>
        Public ReadOnly Property Departments As IDepartmentsRepository Implements IInfoboardUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property

        ''' <summary>
        ''' Gets the data access object for <see cref="Models.Infoboard.Employee"/> items.
        ''' </summary>
        Public ReadOnly Property Employees As IGenericReadOnlyRepository(Of Models.Infoboard.Employee, Guid) Implements IInfoboardUnitOfWork.Employees
            Get
                Return _employees
            End Get
        End Property

        ''' <summary>
        ''' Gets the data access object for <see cref="Models.Infoboard.Event"/> items.
        ''' </summary>
        Public ReadOnly Property Events As IGenericReadOnlyRepository(Of Models.Infoboard.Event, Guid) Implements IInfoboardUnitOfWork.Events
            Get
                Return _events
            End Get
        End Property

        ''' <summary>
        ''' Allows the <see cref="IGenericReadOnlyRepository(Of Models.Infoboard.EventTop)"/> for
        ''' accessing agenda points of the today's events.
        ''' </summary>
        Public ReadOnly Property EventTops As IGenericReadOnlyRepository(Of Models.Infoboard.EventTop, Guid) Implements IInfoboardUnitOfWork.EventTops
            Get
                Return _eventTops
            End Get
        End Property

        ''' <summary>
        ''' Allows the <see cref="IInfoItemsRepository"/> for interaction with
        ''' the current info items and frames.
        ''' </summary>
        Public ReadOnly Property InfoItems As IInfoItemsRepository Implements IInfoboardUnitOfWork.InfoItems
            Get
                Return _infoItems
            End Get
        End Property

        ''' <summary>
        ''' Gets the data access object for <see cref="Models.Infoboard.LoginCode"/> items.
        ''' </summary>
        ''' <remarks>This repository is read only.</remarks>
        Public ReadOnly Property LoginCodes As IGenericReadOnlyRepository(Of Models.Infoboard.LoginCode, Guid) Implements IInfoboardUnitOfWork.LoginCodes
            Get
                Return _loginCodes
            End Get
        End Property

        ''' <summary>
        ''' Gets the data access object for <see cref="Models.Infoboard.Plan"/> items.
        ''' </summary>
        Public ReadOnly Property Plans As IGenericReadOnlyRepository(Of Models.Infoboard.Plan, Guid) Implements IInfoboardUnitOfWork.Plans
            Get
                Return _plans
            End Get
        End Property

        ''' <summary>
        ''' Gives access to the presences stored in the database.
        ''' </summary>
        Public ReadOnly Property Presences As IPresencesRepository Implements IInfoboardUnitOfWork.Presences
            Get
                Return _presences
            End Get
        End Property

        ''' <summary>
        ''' Gets the data access object for <see cref="Models.Infoboard.ReservedResources"/> items.
        ''' </summary>
        Public ReadOnly Property Reservations As IGenericReadOnlyRepository(Of Models.Infoboard.ReservedResources, Guid) Implements IInfoboardUnitOfWork.Reservations
            Get
                Return _reservations
            End Get
        End Property

        ''' <summary>
        ''' Gets the data access object for state items.
        ''' </summary>
        Public ReadOnly Property States As Models.Common.IStatesRepository Implements IInfoboardUnitOfWork.States
            Get
                Return _states
            End Get
        End Property

        ''' <summary>
        ''' Allows the <see cref="IGenericRepository(Of Models.Infoboard.Task)"/> for
        ''' loading tasks from the database.
        ''' </summary>
        Public ReadOnly Property Tasks As IGenericRepository(Of Models.Infoboard.Task) Implements IInfoboardUnitOfWork.Tasks
            Get
                Return _tasks
            End Get
        End Property

        ''' <summary>
        ''' Exposes the task history entries. Like Tasks, its pending changes are written by
        ''' SaveChanges and dropped by ClearChanges.
        ''' </summary>
        Public ReadOnly Property TaskHistories As IGenericRepository(Of Models.TaskManagement.TaskHistoryEntry) Implements IInfoboardUnitOfWork.TaskHistories
            Get
                Return _taskHistories
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Creates a new <see cref="InfoboardUnitOfWork"/>
        ''' </summary>
        ''' <param name="contextFactory">The <see cref="Entities"/> used to access the database.</param>
        Public Sub New(contextFactory As Func(Of Entities))
            ' This is checked before any repository is built, so a null factory fails here and not
            ' on first data access.
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

            ' Every repository receives the same factory, so all of them reach the same database.
            _absences = New AbsencesRepository(contextFactory)
            _departments = New Repositories.Assignments.DepartmentsRepository(contextFactory)
            _employees = New EmployeesRepository(contextFactory)
            _events = New EventsRepository(contextFactory)
            _eventTops = New EventTopsRepository(contextFactory)
            _infoItems = New InfoItemsRepository(contextFactory)
            _loginCodes = New LoginCodesRepository(contextFactory)
            _plans = New PlansRepository(contextFactory)
            _presences = New PresencesRepository(contextFactory)
            _reservations = New ReservedResourcesRepository(contextFactory)
            _states = New Repositories.Common.StatesRepository(contextFactory)
            _tasks = New TasksRepository(contextFactory)
            _taskHistories = New Repositories.TaskManagement.HistoryEntriesRepository(contextFactory)
        End Sub

        ''' <summary>
        ''' Discards the pending changes of tasks and task histories without writing them. The other
        ''' repositories are left as they are.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.Infoboard.IInfoboardUnitOfWork.ClearChanges
            _tasks.ClearChanges()
            _taskHistories.ClearChanges()
        End Sub

        ''' <summary>
        ''' Writes the pending task and task history changes through one context created for this
        ''' call, then clears them.
        ''' </summary>
        Public Sub SaveChanges() Implements Models.Infoboard.IInfoboardUnitOfWork.SaveChanges
            Using context = _contextFactory.Invoke
                ' Opening the connection explicitly keeps it open until the context is disposed.
                ' Both repository saves and the final SaveChanges then run over one connection.
                context.Database.Connection.Open()
                _tasks.SaveChanges(context)
                _taskHistories.SaveChanges(context)
                context.SaveChanges()

                ' This is reached only after context.SaveChanges returns. An exception skips it
                ' and leaves the pending changes for a later attempt.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Checks the availability of the <see cref="DataSource"/>.
        ''' </summary>
        ''' <returns>True if the data source is available, false otherwise.</returns>
        Public Function IsDataSourceAvailable() As Boolean Implements IInfoboardUnitOfWork.IsDataSourceAvailable
            ' Any exception, including one from the factory or the connection, is mapped to False
            ' and is not rethrown or logged.
            Try
                Using context = _contextFactory.Invoke
                    ' FirstOrDefault forces one query against the database. The row itself is not
                    ' used, and an empty table still counts as available.
                    Dim result = context.LorvatorSet.FirstOrDefault

                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
