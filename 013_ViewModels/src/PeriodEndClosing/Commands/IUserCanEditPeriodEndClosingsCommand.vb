' Declares a parameterless Boolean check of whether period end closings can be edited.
Namespace PeriodEndClosing.Commands
Public Interface IUserCanEditPeriodEndClosingsCommand
    Function CanEdit() As Boolean
End Interface
End Namespace
