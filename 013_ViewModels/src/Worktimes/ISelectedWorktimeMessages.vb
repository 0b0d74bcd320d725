' Declares the messages for a selected worktime: adding corrections, removing worktimes or
' corrections, and a selected view model property paired with its change event.
Namespace Worktimes

    Public Interface ISelectedWorktimeMessages

        ''' <summary>
        ''' Adding takes a model Worktime, while the removals take grid view models, so callers need
        ''' whichever form each method expects.
        ''' </summary>
        Sub AddCorrectionWorktime(worktime As Models.Worktimes.Worktime)
        Sub RemoveWorktimeOnAuthorization(worktime As WorktimeGridViewModel)
        Sub RemoveCorrectionOnDecline(worktime As WorktimeGridViewModel)

        Sub RemoveSelectedWorktime()

        Event SelectedWorktimeViewModelChanged(sender As Object, vm As WorktimeGridViewModel)
        Property SelectedWorktimeViewModel As WorktimeGridViewModel
    End Interface
End Namespace
