' Supplies the selected task's Guid; it is nullable, so callers must handle Nothing.
Namespace Reports
Public Interface ISelectedTaskResolver

    ReadOnly Property TaskId As Guid?

End Interface
End Namespace
