Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment

Namespace Assignments
    ''' <summary>
    ''' The four assignment lookups over one context factory, as an assignment is picked: business,
    ''' department, activity and company.
    ''' </summary>
    <RepositoryComponent>
    Public Class AssignmentUnitOfWork
        Implements IAssignmentUnitOfWork

        Private _businesses As BusinessesRepository
        Private _departments As DepartmentsRepository
        Private _activities As ActivitiesRepository
        Private _companies As CompaniesRepository

        ''' <summary>
        ''' All four lookups share the one context factory passed in. Each is built once here, and
        ''' every property read returns that same instance.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            ' A missing factory is rejected before any repository exists, so the unit is either
            ' complete or not created at all.
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _businesses = New BusinessesRepository(contextFactory)
            _departments = New DepartmentsRepository(contextFactory)
            _activities = New ActivitiesRepository(contextFactory)
            _companies = New CompaniesRepository(contextFactory)
        End Sub

        ''' <summary>
        ''' Exposed only through the interface type, which is how callers reach GetBusinesses and
        ''' GetAllBusinesses.
        ''' </summary>
        Public ReadOnly Property Businesses As IBusinessesRepository Implements IAssignmentUnitOfWork.Businesses
            Get
                Return _businesses
            End Get
        End Property

        Public ReadOnly Property Departments As IDepartmentsRepository Implements IAssignmentUnitOfWork.Departments
            Get
                Return _departments
            End Get
        End Property

        Public ReadOnly Property Activities As IActivitiesRepository Implements IAssignmentUnitOfWork.Activities
            Get
                Return _activities
            End Get
        End Property

        ''' <summary>
        ''' CompaniesRepository offers only GetCompanies, which filters by id alone.
        ''' </summary>
        Public ReadOnly Property Companies As ICompaniesRepository Implements IAssignmentUnitOfWork.Companies
            Get
                Return _companies
            End Get
        End Property
    End Class
End Namespace
