' Supplies the selected worktime's Guid as a nullable, which may be Nothing.
Namespace Reports
Public Interface ISelectedWorktimeResolver

    ReadOnly Property WorktimeId As Guid?

End Interface
End Namespace
