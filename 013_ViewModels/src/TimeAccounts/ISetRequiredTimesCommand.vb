' Declares time-account commands: setting required times for a year with a Boolean outcome,
' showing batch equalization, and showing an employment's time account for a deadline date.
Namespace TimeAccounts
Public Interface ISetRequiredTimesCommand
    Function SetRequiredTimes(year As Integer) As Boolean
End Interface

Public Interface IShowBatchEqualizationCommand
    Sub ShowBatchEqualization()
End Interface

Public Interface IShowEmploymentTimeAccount

    Sub ShowTimeAccount(employmentUID As Guid, deadline As Date)

End Interface
End Namespace
