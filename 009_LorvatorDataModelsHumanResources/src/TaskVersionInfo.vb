' Version note for one task, holding a version string plus separate internal and customer texts.
Imports System.ComponentModel.DataAnnotations
Public Class TaskVersionInfo

    Public Property VersionInfoUID As System.Guid
    Public Property TaskUID As System.Guid
    ''' <summary>
    ''' Nothing here means the note has no Kategorie, whereas TaskUID always holds a value.
    ''' </summary>
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property AbVersion As String
    Public Property InterneInfo As String
    Public Property KundenInfo As String

    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Tasks As Tasks

End Class
