' Groups the pin, state, type and employment repositories behind one unit of work, all created
' from the same context factory. Only the pin repository takes part in ClearChanges and
' SaveChanges. SaveChanges opens one context, lets the pin repository queue its edits, deletions
' and additions on it, then commits. The overload that takes a context leaves committing to the
' caller.
Imports Models.Pins

Namespace Pins
Public Class PinsUnitOfWork
    Implements IPinUnitOfWork
    ''' <summary>
    ''' Typed as the concrete class so SaveChanges(context) and ClearChanges can be called on it.
    ''' </summary>
    Private _pins As PinsRepository
    Private _states As Common.StatesRepository
    Private _typs As Common.TypesRepository
    Private _employments As EmployeePortal.EmploymentsRepository
    ''' <summary>
    ''' Kept so SaveChanges can open its own context apart from the ones the repositories create.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public ReadOnly Property Pins As IPinRepository Implements IPinUnitOfWork.Pins
        Get
            Return _pins
        End Get
    End Property

    Public ReadOnly Property States As Models.Common.IStatesRepository Implements IPinUnitOfWork.States
        Get
            Return _states
        End Get
    End Property

    Public ReadOnly Property Typs As Models.Common.ITypesRepository Implements IPinUnitOfWork.Typs
        Get
            Return _typs
        End Get
    End Property

    Public ReadOnly Property Employments As Models.EmployeePortal.IEmploymentsRepository Implements IPinUnitOfWork.Employments
        Get
            Return _employments
        End Get
    End Property

    Public Sub New(ContextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If ContextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(ContextFactory))
        End If

        _contextFactory = ContextFactory
        _pins = New PinsRepository(ContextFactory)
        _states = New Common.StatesRepository(ContextFactory)
        _typs = New Common.TypesRepository(ContextFactory)
        _employments = New EmployeePortal.EmploymentsRepository(ContextFactory)
    End Sub

    Public Sub ClearChanges() Implements IPinUnitOfWork.ClearChanges
        _pins.ClearChanges()
    End Sub

    Public Sub SaveChanges() Implements IPinUnitOfWork.SaveChanges
        ' The connection is opened before queuing so the queued work and the commit share one open
        ' connection.
        Using context = _contextFactory.Invoke
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Empties the pin queue right after replaying it onto the context, before the caller commits
    ''' that context.
    ''' </summary>
    Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
        _pins.SaveChanges(context)
        _pins.ClearChanges()
    End Sub

End Class
End Namespace
