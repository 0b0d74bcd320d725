' Four Boolean filter options for the employee weekplan report: default applicabilities, printing
' assignments, using plans as the source, and filtering only plans.
Namespace Reports.EmployeeWeekplan
Public Interface IEmployeeWeekplanFilterOptionsResolver
    ReadOnly Property DefaultApplicabilities As Boolean
    ReadOnly Property PrintAssignments As Boolean
    ReadOnly Property FromPlans As Boolean
    ReadOnly Property OnlyFilterPlans As Boolean
End Interface
End Namespace
