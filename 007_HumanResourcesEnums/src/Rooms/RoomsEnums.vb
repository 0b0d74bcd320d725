' Room price intervals and seating plan kinds; German aliases reuse the English values, so Tag
' equals Day, which is zero.
Namespace Rooms
    Public Enum PriceIntervals
        Day
        Hour
        ThreeQuarterHour
        Tag = Day
        Stunde = Hour
    End Enum

    Public Enum SeatingPlanTypes
        Template
        SpecialRequest
        Standard = 2
        Backup = 3
    End Enum
End Namespace
