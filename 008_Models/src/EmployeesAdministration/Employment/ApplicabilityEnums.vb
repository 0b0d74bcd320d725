Namespace EmployeesAdministration.Employment
''' <summary>
''' Whether an applicability-day is the default one.
''' </summary>
Public Enum ApplicabilityDefault As Integer
    No = 0
    Yes = 1
End Enum

''' <summary>
''' Weekday of an applicability-day, counted like System.DayOfWeek.
''' </summary>
Public Enum ApplicabilityDayOfWeek As Integer
    Sunday = 0
    Monday = 1
    Tuesday = 2
    Wednesday = 3
    Thursday = 4
    Friday = 5
    Saturday = 6
End Enum

''' <summary>
''' Whether the employee is applicable on an applicability-day.
''' </summary>
Public Enum ApplicabilityEnum As Integer
    NotApplicable = 0
    Applicable = 1
End Enum
End Namespace
