' Declares a parameterless sub for entering times, with no return value.
Namespace ProjectTimes
Public Interface IEnterTimesCommand

    Sub EnterTimes()

End Interface
End Namespace
