' Creates a layout for a numeric program id and reports the outcome as a Boolean.
Namespace Common
    Public Interface ICreateLayoutCommand

        Function CreateLayout(programId As Integer) As Boolean

    End Interface
End Namespace
