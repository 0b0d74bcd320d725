Namespace Remindings
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetCreateRemindingViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class CreateRemindingViewModel
        Inherits ViewModelBase
    End Class
End Namespace
