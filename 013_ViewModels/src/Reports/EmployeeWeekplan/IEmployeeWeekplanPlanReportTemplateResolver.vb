' Resolves which EmployeeWeekplanPlanReportTemplate value the employee weekplan report uses.
Namespace Reports.EmployeeWeekplan
Public Interface IEmployeeWeekplanPlanReportTemplateResolver

    ReadOnly Property EmployeeWeekplanTemplate As HumanResourcesEnums.EmployeeWeekplanPlanReportTemplate

End Interface
End Namespace
