' Declares stepping to the previous or next worktime; neither method reports whether a move
' happened.
Namespace Worktimes
    Public Interface IWorktimesNavigator
        Sub PreviousWorktime()
        Sub NextWorktime()
    End Interface
End Namespace
