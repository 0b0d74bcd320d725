' Declares printing a report with an optional filter preset, which defaults to Nothing, and a
' settings window flag, which defaults to True.
Imports Models.Reports

Namespace Reports

Public Interface IPrintReportCommand

    Sub PrintReport(Optional filterPreset As ReportFilterPreset = Nothing, Optional showSettingsWindow As Boolean = True)

End Interface

End Namespace
