' Bundles the repositories plan validation reads from: employments, their usabilities, plans and
' the plan validation rules.
Imports Models.Employees

Namespace Plans.Validation
    Public Interface IPlansValidationDataSource
        ReadOnly Property Employments As IEmploymentsRepository
        ReadOnly Property EmploymentUsabilities As IEmploymentUsabilitiesRepository
        ReadOnly Property Plans As IPlansRepository
        ReadOnly Property PlanValidationRules As IPlanValidationRulesRepository
    End Interface
End Namespace
