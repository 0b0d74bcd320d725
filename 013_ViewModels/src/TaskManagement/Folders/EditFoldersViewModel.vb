Namespace TaskManagement.Folders
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetEditFoldersViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class EditFoldersViewModel
        Inherits ViewModelBase
    End Class
End Namespace
