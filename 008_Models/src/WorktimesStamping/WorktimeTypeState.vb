' Stamping state of a worktime or a break: open or stopped.
Namespace WorktimesStamping
Public Enum WorktimeTypeState
    Open
    Stopped
    OpenBreak
    StoppedBreak
End Enum
End Namespace
