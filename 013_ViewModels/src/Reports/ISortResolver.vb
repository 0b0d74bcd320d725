' Supplies the ReportSortFieldCollection that a report sorts by.
Imports Models.Reports

Namespace Reports
Public Interface ISortResolver

    ReadOnly Property SortFieldCollection As ReportSortFieldCollection

End Interface
End Namespace
