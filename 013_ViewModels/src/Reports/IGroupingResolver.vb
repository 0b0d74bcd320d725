' Resolves four ReportGroup slots: two intermediate groups, a detail header and a detail group.
Imports Models.Reports

Namespace Reports
Public Interface IGroupingResolver

    ReadOnly Property IntermediateGroup1 As ReportGroup

    ReadOnly Property IntermediateGroup2 As ReportGroup

    ReadOnly Property DetailHeader As ReportGroup

    ReadOnly Property DetailGroup As ReportGroup

End Interface
End Namespace
