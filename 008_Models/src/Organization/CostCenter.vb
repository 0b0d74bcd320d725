' Describes a named cost center and the businesses it applies to, referenced by Guid.
Namespace Organization
    Public Class CostCenter
        Public Property CostCenterUID As Guid
        Public Property Name As String
        Public Property Businesses As IEnumerable(Of Guid)
    End Class
End Namespace
