' Names the fields an absence export can draw on.
Namespace Absences

    Public Enum AbsenceFields

        AbsenceDays
        AbsenceHours
        Day
        EmployeeId
        ReasonShortName
    End Enum
End Namespace
