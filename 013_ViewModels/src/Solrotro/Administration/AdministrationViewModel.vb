Namespace Solrotro.Administration
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetAdministrationViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class AdministrationViewModel
        Inherits ViewModelBase
    End Class
End Namespace
