' Kinds of demand: Plan at 0 and Worktime at 1.
Namespace Events
Public Enum DemandTypes As Integer
    Plan = 0
    Worktime = 1
End Enum
End Namespace
