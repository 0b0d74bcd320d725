' Offers Start and Stop, plus an InactivityTick event that carries InactivityEventArgs.
Namespace Services
    Public Interface IInactivityIndicator

        Event InactivityTick(ByVal sender As Object, ByVal e As InactivityIndicator.InactivityEventArgs)

        Sub Start()
        Sub [Stop]()

    End Interface
End Namespace
