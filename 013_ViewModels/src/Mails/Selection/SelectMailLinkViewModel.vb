' An empty view model that inherits everything from ViewModelBase.
Namespace Mails.Selection
    Public Class SelectMailLinkViewModel
        Inherits ViewModelBase
    End Class
End Namespace
