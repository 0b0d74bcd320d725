''' <summary>
''' Describes a favorite entry: a link target given by a required key and an integer link kind, with
''' title, hint text, color, sort order and an optional validity window. Employment, type and
''' category are optional keys, each paired with a navigation reference.
''' </summary>
Public Class ADR_Favoriten

    Public Property FavoritUID As Guid

    Public Property BeschäftigungUID As Nullable(Of Guid)

    Public Property TypUID As Nullable(Of Guid)

    Public Property KategorieUID As Nullable(Of Guid)

    Public Property LinkUID As Guid

    Public Property LinkTyp As Integer

    Public Property Sichtbarkeitslevel As Integer

    Public Property Farbe As Integer

    Public Property SortId As Integer

    Public Property Privat As Integer

    Public Property GültigVon As Nullable(Of Date)

    Public Property GültigBis As Nullable(Of Date)

    Public Property Titel As String

    Public Property Hinweistext As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property Kategorien As Kategorien

    Public Overridable Property Typen As Typen

End Class
