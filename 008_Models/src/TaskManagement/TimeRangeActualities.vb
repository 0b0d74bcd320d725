' Time direction, where Past and Future alias Last (0) and Coming (1).
Namespace TaskManagement

    Public Enum TimeRangeActualities
        Last
        Coming
        Past = Last
        Future = Coming
    End Enum

End Namespace
