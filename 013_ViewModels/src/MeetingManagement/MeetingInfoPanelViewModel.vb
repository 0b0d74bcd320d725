Namespace MeetingManagement
    ''' <summary>
    ''' The view model that ISolrotroViewModelsFactory.GetMeetingInfoPanelViewModel returns; the program's factory builds it,
    ''' and no file here reads a member of it.
    ''' </summary>
    Public Class MeetingInfoPanelViewModel
        Inherits ViewModelBase
    End Class
End Namespace
