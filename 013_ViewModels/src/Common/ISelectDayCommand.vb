' Returns one chosen Date and takes no input.
Namespace Common
    Public Interface ISelectDayCommand

        Function GetDay() As Date

    End Interface
End Namespace
