' Plain data holder for one search hit: its id, name, type and optional creation date.
Namespace Solrotro.Commands.Search
    Public Class SearchResult
        Public Property CreatedAt As Date?

        Public Property Id As Guid

        Public Property Name As String

        Public Property Type As SearchResultTypes
    End Class
End Namespace
