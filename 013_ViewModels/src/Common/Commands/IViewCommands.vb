' Applies a saved View and saves the current one, returning a nullable id for it.
Imports Models.Common

Namespace Common.Commands
    Public Interface IViewCommands

        Sub ApplyView(view As View)

        Function SaveCurrentView() As Guid?

    End Interface
End Namespace
