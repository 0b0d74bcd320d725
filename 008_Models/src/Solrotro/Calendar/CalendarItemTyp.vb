' Calendar entry kinds; MeetingDay is an alias that shares Meeting's value 0.
Namespace Solrotro.Calendar
Public Enum CalendarItemTyp
    Meeting
    Holiday
    SpecialDay
    MeetingDay = Meeting
End Enum
End Namespace
