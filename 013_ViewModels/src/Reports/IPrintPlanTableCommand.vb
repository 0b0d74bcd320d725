' Declares a parameterless Print call for the plan table.
Namespace Reports
Public Interface IPrintPlanTableCommand
    Sub Print()
End Interface
End Namespace
