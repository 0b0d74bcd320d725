Namespace Common
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetVisibilitiesViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class VisibilitiesViewModel
        Inherits ViewModelBase
    End Class
End Namespace
