' An employment's answer to a use request: Ok, Maybe or NotOk.
Namespace UseRequests
Public Enum EmploymentUseRequestVote
    Ok
    Maybe
    NotOk
End Enum
End Namespace
