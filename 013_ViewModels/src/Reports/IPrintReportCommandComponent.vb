' Provides an IPrintReportCommand through one getter for callers that need one.
Namespace Reports

Public Interface IPrintReportCommandComponent

    Function GetPrintReportCommand() As IPrintReportCommand

End Interface

End Namespace
