' Pairs a flag for whether to use the selected employment with that employment's Guid.
Namespace Reports
Public Interface ISelectedEmploymentResolver

    ReadOnly Property UseSelectedEmployment As Boolean

    ReadOnly Property SelectedEmploymentId As Guid

End Interface
End Namespace
