' Groups the business-day, business, threshold and worktime repositories behind one object. The
' constructor builds each repository from the same context factory, and the read-only properties
' hand them out typed as their interfaces, so callers depend only on those contracts.
Imports Models.Analysis
Imports Models.Analysis.Dashboard.Productivity
Imports Models.Assignment
Imports Models.Worktimes
Imports Repositories.Analysis.Dashboard.Productivity
Imports Repositories.Assignments
Imports Repositories.Worktimes

Namespace Analysis
Public Class DashboardUnitOfWork
    Implements IDashboardUnitOfWork

    ''' <summary>
    ''' These fields are assigned only in the constructor, so each property returns the same
    ''' instance for the object's whole lifetime.
    ''' </summary>
    Private _businessDays As BusinessDaysRepository

    Private _businesses As BusinessesRepository

    Private _thresholds As ThresholdsRepository
    Private _worktimes As WorktimesRepository

    Public ReadOnly Property BusinessDays As IBusinessDaysRepository Implements IDashboardUnitOfWork.BusinessDays
        Get
            Return _businessDays
        End Get
    End Property

    Public ReadOnly Property Businesses As IBusinessesRepository Implements IDashboardUnitOfWork.Businesses
        Get
            Return _businesses
        End Get
    End Property

    Public ReadOnly Property Thresholds As IThresholdsRepository Implements IDashboardUnitOfWork.Thresholds
        Get
            Return _thresholds
        End Get
    End Property

    Public ReadOnly Property Worktimes As IWorktimesRepository Implements IDashboardUnitOfWork.Worktimes
        Get
            Return _worktimes
        End Get
    End Property

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        ' The factory is checked before any repository is built, so a missing factory fails here
        ' with its parameter name.
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

        ' All four repositories receive the one factory delegate.
        _businessDays = New BusinessDaysRepository(contextFactory)

        _businesses = New BusinessesRepository(contextFactory)

        _thresholds = New ThresholdsRepository(contextFactory)
        _worktimes = New WorktimesRepository(contextFactory)
    End Sub

End Class
End Namespace
