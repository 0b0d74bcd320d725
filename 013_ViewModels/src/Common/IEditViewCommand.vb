' Edits the view with the given id and returns a Boolean outcome.
Namespace Common
    Public Interface IEditViewCommand

        Function EditView(viewUID As Guid) As Boolean

    End Interface
End Namespace
