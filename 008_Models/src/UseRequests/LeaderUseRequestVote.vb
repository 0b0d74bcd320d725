' A leader's decision on a use request: Deny, Check or Commit.
Namespace UseRequests
Public Enum LeaderUseRequestVote
    Deny
    Check
    Commit
End Enum
End Namespace
