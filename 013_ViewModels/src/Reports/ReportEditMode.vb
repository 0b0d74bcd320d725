' Two edit modes, Report and PortfolioPage, with implicit values 0 and 1.
Namespace Reports
Public Enum ReportEditMode
    Report
    PortfolioPage
End Enum
End Namespace
