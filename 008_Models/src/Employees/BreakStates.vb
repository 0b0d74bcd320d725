' Break check outcomes, from Ok at 0 up to NoBreak at 3.
Namespace Employees
Public Enum BreakStates As Integer
    Ok = 0
    ToShort = 1
    ToLate = 2
    NoBreak = 3
End Enum
End Namespace
