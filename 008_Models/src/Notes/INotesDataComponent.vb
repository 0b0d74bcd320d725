' A data component that exposes only the notes repository.
Namespace Notes
    Public Interface INotesDataComponent

        ReadOnly Property Notes() As INotesRepository

    End Interface
End Namespace
