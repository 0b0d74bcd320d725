' Boolean report option for whether deleted entries are included.
Namespace Reports
Public Interface IShowDeletedResolver

    ReadOnly Property ShowDeleted As Boolean

End Interface
End Namespace
