' Declares listing the ReportSortFieldCollection options available to a given report identifier.
Imports Models.Reports

Namespace Reports
Public Interface IGetReportSortCollectionsCommand

    Function GetSortCollections(ByVal reportId As HumanResourcesEnums.Reports) As IEnumerable(Of ReportSortFieldCollection)

End Interface
End Namespace
