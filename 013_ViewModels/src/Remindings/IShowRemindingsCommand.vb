Namespace Remindings

''' <summary>
''' The start position is passed as a Func, so the caller can compute it lazily.
''' </summary>
Public Interface IShowRemindingsCommand

    ''' <summary>
    ''' Opens the UserControl
    ''' </summary>
    ''' <param name="getStartPosition">
    ''' Position the user control should be opened
    ''' if the value is null, it will be centered to the parent's screen (default)
    ''' </param>
    Sub ShowRemindings(ByVal viewmodel As RemindingsViewModel, Optional ByVal getStartPosition As Func(Of Drawing.Point) = Nothing)

End Interface

End Namespace
