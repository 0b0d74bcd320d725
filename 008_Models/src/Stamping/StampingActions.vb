' The four stamp kinds: start and end of work and of breaks.
Namespace Stamping

    Public Enum StampingActions
        WorkStart
        BreakStart
        BreakEnd
        WorkEnd
    End Enum

End Namespace
