' Enumerates how the Companyboard list is grouped and filtered; Department is 0 for grouping but 2
' for filtering.
Namespace Solrotro.Companyboard
Public Enum CompanyboardListGroupingMode
    Department
    Business
End Enum

Public Enum CompanyboardFilterMode
    Teams
    Business
    Department
End Enum
End Namespace
