Namespace Pins
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetPinBoardViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class PinBoardViewModel
        Inherits ViewModelBase
    End Class
End Namespace
