' Starts vacation creation without any input and reports the outcome as a Boolean.
Namespace Absences
    Public Interface ICreateVacationCommand

        Function CreateVacation() As Boolean

    End Interface
End Namespace
