Namespace TaskManagement
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetSimpleTaskEditViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class SimpleTaskEditViewModel
        Inherits ViewModelBase
    End Class
End Namespace
