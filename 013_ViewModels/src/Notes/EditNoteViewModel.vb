Namespace Notes
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetEditNoteViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class EditNoteViewModel
        Inherits ViewModelBase
    End Class
End Namespace
