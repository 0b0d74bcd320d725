' Sales article group record: identity, change time, name, number, short name, ordering and stock.
Namespace Sales
Public Class ArticleGroup
    Property Id As Guid
    Property ChangedAt As Date
    Property Name As String
    Property Number As Integer
    Property Shortname As String
    Property SortId As Integer
    Property Stock As Integer
End Class
End Namespace
