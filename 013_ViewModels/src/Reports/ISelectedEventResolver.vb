' Supplies the selected event's Guid; it is nullable, so callers must handle Nothing.
Namespace Reports
Public Interface ISelectedEventResolver

    ReadOnly Property EventId As Guid?

End Interface
End Namespace
