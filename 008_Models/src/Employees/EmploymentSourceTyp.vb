' Source kinds for an employment lookup, numbered 0 to 4.
Namespace Employees
Public Enum EmploymentSourceTyp As Integer
    Business = 0
    Department = 1
    Team = 2
    CustomerProject = 3
    Meeting = 4
End Enum
End Namespace
