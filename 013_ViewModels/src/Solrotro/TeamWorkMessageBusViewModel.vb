Namespace Solrotro
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetSolrotroMessagebusViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class TeamWorkMessageBusViewModel
        Inherits ViewModelBase
    End Class
End Namespace
