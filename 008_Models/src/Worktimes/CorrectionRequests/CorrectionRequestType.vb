' Correction kinds with fixed values 21 and 22 instead of the default 0 and 1.
Namespace Worktimes.CorrectionRequests
Public Enum CorrectionRequestType
    CorrectExistingWorktime = 21
    CorrectMissingWorktime = 22
End Enum
End Namespace
