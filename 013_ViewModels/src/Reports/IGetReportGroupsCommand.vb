' Declares listing the ReportGroup options available to a given report identifier.
Imports Models.Reports

Namespace Reports
Public Interface IGetReportGroupsCommand

    Function GetGroups(ByVal reportId As HumanResourcesEnums.Reports) As IEnumerable(Of ReportGroup)

End Interface
End Namespace
