Namespace Rooms
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetRoomsViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class RoomsViewModel
        Inherits ViewModelBase
    End Class
End Namespace
