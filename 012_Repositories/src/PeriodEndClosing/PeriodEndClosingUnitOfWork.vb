' Groups the period-end-closing, business and department repositories, all built from one context
' factory, behind one unit-of-work interface. SaveChanges creates a single context, lets the
' closing repository stage its deletes, edits and inserts on it, and commits once. It then clears
' the closing repository's pending lists. The business and department repositories are neither
' saved nor cleared here.
Imports Models.PeriodEndClosing
Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment

Namespace PeriodEndClosing

    Public Class PeriodEndClosingUnitOfWork
        Implements IPeriodEndClosingUnitOfWork

        Private ReadOnly _contextFactory As Func(Of Entities)
        Private ReadOnly _periodEndClosings As PeriodEndClosingRepository
        Private ReadOnly _businesses As Assignments.BusinessesRepository
        Private ReadOnly _departments As Assignments.DepartmentsRepository

        Public ReadOnly Property PeriodEndClosings As IPeriodEndClosingRepository Implements IPeriodEndClosingUnitOfWork.PeriodEndClosings
            Get
                Return _periodEndClosings
            End Get
        End Property

        Public ReadOnly Property Businesses As IBusinessesRepository Implements IPeriodEndClosingUnitOfWork.Businesses
            Get
                Return _businesses
            End Get
        End Property

        Public ReadOnly Property Departments As IDepartmentsRepository Implements IPeriodEndClosingUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory
            ' The factory, not a context, is passed on, so the closing repository opens its own
            ' context for each read.
            _periodEndClosings = New PeriodEndClosingRepository(contextFactory)
            _businesses = New Assignments.BusinessesRepository(contextFactory)
            _departments = New Assignments.DepartmentsRepository(contextFactory)
        End Sub

        Public Sub SaveChanges() Implements IPeriodEndClosingUnitOfWork.SaveChanges
            Using context = _contextFactory.Invoke()
                _periodEndClosings.SaveChanges(context)
                context.SaveChanges()
                ' Clearing comes after the commit, so a failed save leaves the closing changes
                ' queued for a retry.
                ClearChanges()
            End Using
        End Sub

        Public Sub ClearChanges() Implements IPeriodEndClosingUnitOfWork.ClearChanges
            _periodEndClosings.ClearChanges()
        End Sub

    End Class

End Namespace
