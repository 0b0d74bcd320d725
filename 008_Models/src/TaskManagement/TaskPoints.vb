' Story point sizes, numbered 0 to 5 rather than by their point values.
Namespace TaskManagement

    Public Enum TaskPoints
        P1
        P2
        P3
        P5
        P8
        P13
    End Enum

End Namespace
