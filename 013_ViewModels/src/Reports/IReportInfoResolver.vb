' Supplies version, website and product name strings for reports.
Namespace Reports
Public Interface IReportInfoResolver

    ReadOnly Property Version As String

    ReadOnly Property Website As String

    ReadOnly Property ProductName As String

End Interface
End Namespace
