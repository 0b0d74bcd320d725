' Describes a region command whose parameterless SetRegion sits beside read-only business and
' department ids and names.
Namespace Support.Commands
    Public Interface ISelectRegionCommand
        Sub SetRegion()
        ReadOnly Property BusinessId() As Guid
        ReadOnly Property BusinessName() As String
        ReadOnly Property DepartmentId() As Guid
        ReadOnly Property DepartmentName() As String
    End Interface
End Namespace
