' Sales article record with identity, change time, optional integer group references, stock, sort
' order, names and two tax values.
Namespace Sales
Public Class Article
    Property Id As Guid
    Property ChangedAt As Date
    Property ArticleGroupId As Integer?
    Property MainGroupId As Integer?
    Property Stock As Integer
    Property Number As Integer
    Property SortId As Integer
    Property Name As String

    Property Shortname As String

    Property TaxInHouse As Decimal

    Property TaxOutOfHouse As Decimal
End Class
End Namespace
