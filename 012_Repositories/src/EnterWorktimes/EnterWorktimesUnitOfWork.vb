' Bundles the repositories that worktime entry needs into one object, so a caller can get
' worktimes, businesses, departments, activities, workplaces, employments, employment usabilities
' and events from a single source. The constructor builds every repository from the same context
' factory, and the read-only properties hand each one out through its model interface. No
' repository is replaced after construction, so each property returns the same instance for the
' object's lifetime.
Imports Models.Employees
Imports Models.EnterWorktimes
Imports Models.Events

Namespace EnterWorktimes
  Public Class EnterWorktimesUnitOfWork
    Implements IEnterWorktimesUnitOfWork

    ''' <summary>
    ''' Concrete repository types are held here so this class can reach their full members, while
    ''' the properties below expose only the interface types.
    ''' </summary>
    Private _worktimes As Employees.WorktimesRepository
    Private _businesses As Assignments.BusinessesRepository
    Private _departments As Assignments.DepartmentsRepository
    Private _activities As Assignments.ActivitiesRepository
    Private _workplaces As Assignments.WorkplacesRepository
    Private _employments As Employees.EmploymentsRepository
    Private _employmentUsabilities As Employees.EmploymentUsabilitiesRepository
    Private _events As Events.EventsRepository

#Region " Public Properties "

    ''' <summary>
    ''' Each property returns a concrete repository typed as its interface, so callers stay bound to
    ''' the model contracts rather than to the data layer.
    ''' </summary>
    Public ReadOnly Property Worktimes As IWorktimesRepository Implements IEnterWorktimesUnitOfWork.Worktimes
      Get
        Return _worktimes
      End Get
    End Property

    Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements IEnterWorktimesUnitOfWork.Businesses
      Get
        Return _businesses
      End Get
    End Property

    Public ReadOnly Property Department As Models.Assignment.IDepartmentsRepository Implements IEnterWorktimesUnitOfWork.Department
      Get
        Return _departments
      End Get
    End Property

    Public ReadOnly Property Activities As Models.Assignment.IActivitiesRepository Implements IEnterWorktimesUnitOfWork.Activities
      Get
        Return _activities
      End Get
    End Property

    Public ReadOnly Property Workplaces As Models.Assignment.IWorkplacesRepository Implements IEnterWorktimesUnitOfWork.Workplaces
      Get
        Return _workplaces
      End Get
    End Property

    Public ReadOnly Property Employments As IEmploymentsRepository Implements IEnterWorktimesUnitOfWork.Employments
      Get
        Return _employments
      End Get
    End Property

    Public ReadOnly Property EmploymentUsabilities As IEmploymentUsabilitiesRepository Implements IEnterWorktimesUnitOfWork.EmploymentUsabilities
      Get
        Return _employmentUsabilities
      End Get
    End Property

    Public ReadOnly Property Events As IEventsRepository Implements IEnterWorktimesUnitOfWork.Events
      Get
        Return _events
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Every repository receives the same factory delegate, not a shared context, so each one opens
    ''' its own contexts whenever it calls the factory.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
      ' The check runs before any repository is built, so a missing factory fails here and not
      ' later inside an individual repository.
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      _worktimes = New Employees.WorktimesRepository(contextFactory)
      _businesses = New Assignments.BusinessesRepository(contextFactory)
      _departments = New Assignments.DepartmentsRepository(contextFactory)
      _activities = New Assignments.ActivitiesRepository(contextFactory)
      _workplaces = New Assignments.WorkplacesRepository(contextFactory)
      _employments = New Employees.EmploymentsRepository(contextFactory)
      _employmentUsabilities = New Employees.EmploymentUsabilitiesRepository(contextFactory)
      _events = New Events.EventsRepository(contextFactory)
    End Sub

  End Class
End Namespace
