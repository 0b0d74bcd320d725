' Bundles the business, department and view repositories, all built from one context factory, and
' commits view changes as one unit. SaveChanges makes a fresh context, opens its connection, lets
' the views repository stage its pending work into that context, saves it, and then clears the
' pending work. Only the views repository takes part in saving and clearing.
Imports MODEL_View = Models.Common
Imports Models.Assignment
Imports Repositories.Assignments
Namespace Common
    Public Class ViewsUnitOfWork : Implements MODEL_View.IViewsUnitOfWork
        Public ReadOnly Property Businesses As IBusinessesRepository Implements MODEL_View.IViewsUnitOfWork.Businesses
            Get
                Return _businesses
            End Get
        End Property
        Public ReadOnly Property Departments As IDepartmentsRepository Implements MODEL_View.IViewsUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property
        Public ReadOnly Property Views As MODEL_View.IViewsRepository Implements MODEL_View.IViewsUnitOfWork.Views
            Get
                Return _views
            End Get
        End Property
        Private _businesses As BusinessesRepository
        Private _departments As DepartmentsRepository
        Private _views As ViewsRepository
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            ' Fails before any repository is built, so none holds a null factory.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
            _businesses = New BusinessesRepository(contextFactory)
            _departments = New DepartmentsRepository(contextFactory)
            _views = New ViewsRepository(contextFactory)
        End Sub
        Public Sub ClearChanges() Implements MODEL_View.IViewsUnitOfWork.ClearChanges
            _views.ClearChanges()
        End Sub
        Public Sub SaveChanges() Implements MODEL_View.IViewsUnitOfWork.SaveChanges
            ' Each save uses its own context, and Using disposes it even when the save throws.
            Using context = _contextFactory.Invoke
                context.Database.Connection.Open()
                _views.SaveChanges(context)
                context.SaveChanges()
                ' Runs only after context.SaveChanges returns, so a failed save leaves the pending
                ' changes in place for another attempt.
                ClearChanges()
            End Using
        End Sub
    End Class
End Namespace
