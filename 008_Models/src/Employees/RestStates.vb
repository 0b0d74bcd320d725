' Rest outcome values; Rest11h aliases RestToShort, so both equal 1.
Namespace Employees
Public Enum RestStates As Integer
    RestOk = 0
    RestToShort = 1
    Rest11h = RestToShort
End Enum
End Namespace
