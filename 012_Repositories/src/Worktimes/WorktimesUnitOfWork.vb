' Gathers the worktime-related repositories behind one unit of work, building each one from the
' same HumanResources context factory and exposing it through the interface properties. Ten
' repositories are created, but only the performances, worktimes, correction requests and posts
' repositories take part in saving and clearing. A save opens one fresh context, lets each of
' those four write its pending changes into it, commits them with a single context save, and then
' clears their pending changes.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment
Imports Models.Employees
Imports Models.Posts
Imports Models.Stampingmodel
Imports Models.Common
Imports Models.Worktimes
Imports Models.Worktimes.CorrectionRequests
Imports Repositories.Assignments
Imports Repositories.Common
Imports Repositories.Employees
Imports Repositories.StampingModels
Imports Repositories.Worktimes.CorrectionRequests
Imports Repositories.Posts
Imports IPlansRepository = Models.Worktimes.IPlansRepository
Imports IWorktimesRepository = Models.Worktimes.IWorktimesRepository

Namespace Worktimes



''' <summary>
''' Default implementation of <see cref="IWorktimesUnitOfWork"/> using the HumanResources EF data model
''' </summary>
Public Class WorktimesUnitOfWork
    Implements IWorktimesUnitOfWork

    ''' <summary>
    ''' Each repository is created once in the constructor, and the properties hand back that same
    ''' instance every time, so changes staged through a property stay pending until SaveChanges or
    ''' ClearChanges.
    ''' </summary>
    Dim _absences As AbsencesRepository
    Dim _businesses As BusinessesRepository
    Dim _departments As DepartmentsRepository
    Dim _efforts As PerformancesRepository
    Dim _stampingModels As StampingModelsRepository
    Dim _types As TypesRepository
    Dim _worktimes As WorktimesRepository
    Dim _correctionRequests As CorrectionRequestsRepository
    Dim _plans As PlansRepository
    Dim _posts As PostsRepository

    ''' <summary>
    ''' Kept so that SaveChanges can create its own short-lived context. The repositories received
    ''' the same factory separately.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    ''' <inheritdoc />
    ReadOnly _
        Property Absences As IAbsencesRepository _
        Implements IWorktimesUnitOfWork.Absences
        Get
            Return _absences
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property Businesses As IBusinessesRepository Implements IWorktimesUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property _
        Departments As IDepartmentsRepository _
        Implements IWorktimesUnitOfWork.Departments
        Get
            Return _departments
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property _
        Performances As IWorktimePerformancesRepository _
        Implements IWorktimesUnitOfWork.Performances
        Get
            ' The Performances property is backed by the _efforts field, which holds a
            ' PerformancesRepository.
            Return _efforts
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property _
        StampingModels As IStampingModelsRepository _
        Implements IWorktimesUnitOfWork.StampingModels
        Get
            Return _stampingModels
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property Types As ITypesRepository Implements IWorktimesUnitOfWork.Types
        Get
            Return _types
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property _
        Worktimes As IWorktimesRepository _
        Implements IWorktimesUnitOfWork.Worktimes
        Get
            Return _worktimes
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property _
        CorrectionRequests As ICorrectionRequestsRepository _
        Implements IWorktimesUnitOfWork.CorrectionRequests
        Get
            Return _correctionRequests
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property Plans As IPlansRepository Implements IWorktimesUnitOfWork.Plans
        Get
            Return _plans
        End Get
    End Property

    ''' <inheritdoc />
    ReadOnly Property Posts As IPostsRepository Implements IWorktimesUnitOfWork.Posts
        Get
            Return _posts
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of <see cref="WorktimesUnitOfWork"/> class
    ''' </summary>
    ''' <param name="contextFactory">The <see cref="Entities"/> context factory</param>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        ' Checked before any repository is built, so a null factory never leaves a half-built unit
        ' of work.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory

        ' Each repository gets the factory rather than a context instance. A context is only
        ' shared among them inside SaveChanges, where one is passed in explicitly.
        _absences = New AbsencesRepository(contextFactory)
        _businesses = New BusinessesRepository(contextFactory)
        _departments = New DepartmentsRepository(contextFactory)
        _efforts = New PerformancesRepository(contextFactory)
        _stampingModels = New StampingModelsRepository(contextFactory)
        _types = New TypesRepository(contextFactory)
        _worktimes = New WorktimesRepository(contextFactory)
        _correctionRequests = New CorrectionRequestsRepository(contextFactory)
        _plans = New PlansRepository(contextFactory)
        _posts = New PostsRepository(contextFactory)
    End Sub

    ''' <inheritdoc />
    Public Sub ClearChanges() Implements IWorktimesUnitOfWork.ClearChanges
        ' Clears the same four repositories that SaveChanges writes, leaving the other six
        ' untouched.
        _efforts.ClearChanges()
        _worktimes.ClearChanges()
        _correctionRequests.ClearChanges()
        _posts.ClearChanges()
    End Sub

    ''' <inheritdoc />
    Public Sub SaveChanges() Implements IWorktimesUnitOfWork.SaveChanges
        ' The Using block disposes the context, and with it the connection, after the commit or
        ' when any step throws.
        Using context = _contextFactory.Invoke()
            ' In Entity Framework, a connection that is opened explicitly stays open until the
            ' context is disposed. That keeps one connection across the repository writes and the
            ' final commit.
            context.Database.Connection.Open()

            ' The repositories stage their changes into the shared context in this order:
            ' performances, worktimes, correction requests, then posts. Nothing reaches the
            ' database before context.SaveChanges below.
            _efforts.SaveChanges(context)
            _worktimes.SaveChanges(context)
            _correctionRequests.SaveChanges(context)
            _posts.SaveChanges(context)

            ' A single commit writes everything the four repositories staged. If it throws,
            ' ClearChanges is skipped and the pending changes stay in the repositories.
            context.SaveChanges()
            ' Runs only after a successful commit, so a later save does not write the same changes
            ' again.
            ClearChanges()
        End Using
    End Sub
End Class
End Namespace
