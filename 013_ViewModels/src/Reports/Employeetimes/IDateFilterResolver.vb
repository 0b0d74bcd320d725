' Resolves the DateFilterTyp value used by the employee times report.
Namespace Reports.Employeetimes
Public Interface IDateFilterResolver

    ReadOnly Property DateFilter As HumanResourcesEnums.DateFilterTyp

End Interface
End Namespace
