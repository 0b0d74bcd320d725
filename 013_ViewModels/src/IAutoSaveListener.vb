''' <summary>
''' Single callback a caller invokes to make the implementer persist its changes.
''' </summary>
Public Interface IAutoSaveListener
    Sub SaveChanges()
End Interface
