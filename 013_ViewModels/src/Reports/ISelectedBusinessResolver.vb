' Supplies the Guid of the selected business, which is a value type and never Nothing.
Namespace Reports
Public Interface ISelectedBusinessResolver

    ReadOnly Property BusinessId As Guid

End Interface
End Namespace
