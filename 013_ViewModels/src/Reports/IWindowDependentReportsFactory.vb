' Provides the window-bound IPrintPlanTableCommand for IReportsCommandFactory.GetReportsCommand.
Namespace Reports
Public Interface IWindowDependentReportsFactory

    Function GetPrintPlanTableCommand() As IPrintPlanTableCommand

End Interface
End Namespace
