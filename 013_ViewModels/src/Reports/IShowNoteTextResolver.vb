' Boolean report option for whether note text is shown.
Namespace Reports
Public Interface IShowNoteTextResolver

    ReadOnly Property ShowNoteText As Boolean

End Interface
End Namespace
