' Three Boolean options that show the business, workplace and activity shorts in reports.
Namespace Reports
Public Interface IShowPlanShortsResolver

    ReadOnly Property ShowBusinessShort As Boolean

    ReadOnly Property ShowWorkplaceShort As Boolean

    ReadOnly Property ShowActivityShort As Boolean

End Interface
End Namespace
