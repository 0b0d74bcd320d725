' Presence values, from Expected at 0 up to StampedOut at 3.
Namespace Employees
Public Enum PresenceStates As Integer
    Expected = 0
    Present = 1
    InBreak = 2
    StampedOut = 3
End Enum
End Namespace
