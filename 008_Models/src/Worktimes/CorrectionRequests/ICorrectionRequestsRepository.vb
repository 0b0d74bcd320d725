' Correction requests filtered by workplaces, correction types, a user employment id and an
' interval. The other persistence members come from IRepository, and only MarkAsChanged is
' declared here.
Namespace Worktimes.CorrectionRequests
Public Interface ICorrectionRequestsRepository
    Inherits IRepository

    Sub MarkAsChanged(correction As CorrectionRequest)

    Function GetCorrectionRequests(ByVal workplaceIds As IEnumerable(Of Guid),
                              ByVal correctionTypes As IEnumerable(Of CorrectionRequestType),
                              ByVal userEmploymentId As Guid,
                              ByVal intervallStart As DateTime,
                              ByVal intervallEnd As DateTime) As IList(Of CorrectionRequest)

End Interface
End Namespace
