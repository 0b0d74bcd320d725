' Request progress; the leader states run Commit, Check, Deny, the reverse of
' LeaderUseRequestVote's order.
Namespace UseRequests
Public Enum UseRequestState
    None
    Send
    ReceivedByEmployment
    EmploymentOk
    EmploymentMaybe
    EmploymentNotOk
    LeaderCommit
    LeaderCheck
    LeaderDeny
End Enum
End Namespace
