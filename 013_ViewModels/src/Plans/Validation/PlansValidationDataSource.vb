' Bundles the four repositories that plan validation reads from (employments, employment
' usabilities, plans and validation rules) into one object, exposed through
' IPlansValidationDataSource. The constructor takes all four and rejects any that is Nothing. The
' read-only properties then return those same instances, so a caller holding this object can count
' on every repository being present.
Imports Models.Employees
Imports Models.Plans.Validation

Namespace Plans.Validation
Public Class PlansValidationDataSource
    Implements IPlansValidationDataSource

    ''' <summary>
    ''' These fields are assigned only in the constructor, and nothing here reassigns them.
    ''' </summary>
    Private _employments As IEmploymentsRepository
    Private _employmentUsabilities As IEmploymentUsabilitiesRepository
    Private _plans As Models.Plans.IPlansRepository
    Private _validationRules As Models.Plans.IPlanValidationRulesRepository

    ''' <inheritdoc />
    Public ReadOnly Property Employments As IEmploymentsRepository Implements IPlansValidationDataSource.Employments
        Get
            Return _employments
        End Get
    End Property

    Public ReadOnly Property EmploymentUsabilities As IEmploymentUsabilitiesRepository Implements IPlansValidationDataSource.EmploymentUsabilities
        Get
            Return _employmentUsabilities
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property Plans As Models.Plans.IPlansRepository Implements IPlansValidationDataSource.Plans
        Get
            Return _plans
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property PlanValidationRules As Models.Plans.IPlanValidationRulesRepository Implements IPlansValidationDataSource.PlanValidationRules
        Get
            Return _validationRules
        End Get
    End Property


    Public Sub New(employments As IEmploymentsRepository, employmentUsabilities As IEmploymentUsabilitiesRepository,
                   plans As Models.Plans.IPlansRepository, validationRules As Models.Plans.IPlanValidationRulesRepository)

        ' Each check throws ArgumentNullException naming its parameter before any field is
        ' assigned, so an object with a missing repository is never built.
        If employments Is Nothing Then Throw New ArgumentNullException("employments")
        If employmentUsabilities Is Nothing Then Throw New ArgumentNullException("employmentUsabilities")
        If plans Is Nothing Then Throw New ArgumentNullException("plans")
        If validationRules Is Nothing Then Throw New ArgumentNullException("validationRules")

        _employments = employments
        _employmentUsabilities = employmentUsabilities
        _plans = plans
        _validationRules = validationRules

    End Sub

End Class
End Namespace
