' Day information kinds as bit values; Worktime Or Absence gives 5.
Namespace Employees.Search
Public Enum EmploymentWeekDayInformationTyp As Integer
    None = 0
    Worktime = 1
    Plan = 2
    Absence = 4
    SpecialDay = 8
    Wish = 16
End Enum
End Namespace
