' Declares per-reason absence summaries for one employment over an interval. The summaries can be
' limited to certain FehlgrundTyp values, and deleted entries are included on request.
Imports Models.Repositories
Imports HumanResourcesEnums

Namespace Employments.Absences
Public Interface IAbsenceSummariesRepository

    Function GetReasonSummaries(ByVal employmentId As Guid, ByVal intervalStart As Date, ByVal intervalEnd As Date,
                                Optional reasonTypes As IEnumerable(Of FehlgrundTyp) = Nothing, Optional getDeleted As Boolean = False) As IList(Of AbsenceReasonSummary)

End Interface
End Namespace
