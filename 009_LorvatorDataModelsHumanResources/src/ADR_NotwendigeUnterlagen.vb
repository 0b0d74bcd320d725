' Plain data class for a document an employee must provide, tracking its type, status, Wert, note,
' and receipt, validity and reminder dates, plus the attached Dokumente and references to
' employment, document type and employee.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class ADR_NotwendigeUnterlagen

    ''' <summary>
    ''' Sets Dokumente to an empty HashSet, so a newly built object's collection is never Nothing
    ''' and items can be added at once.
    ''' </summary>
    Public Sub New()
        Dokumente = New HashSet(Of Dokumente)
    End Sub

    Public Property NotwendigeUnterlageUID As System.Guid
    Public Property DokumentArtUID As System.Guid
    Public Property MitarbeiterUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property IstBeschäftigungsunabhängig As Boolean
    Public Property Status As Integer
    Public Property Wert As String
    Public Property Notiz As String
    Public Property ErhaltenAm As Nullable(Of Date)
    Public Property GültigAb As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)
    Public Property ErinnerungAm As Nullable(Of Date)
    Public Property Storno As Boolean

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_DokumentArten As FST_DokumentArten
    Public Overridable Property Dokumente As ICollection(Of Dokumente)
    Public Overridable Property ADR As ADR

End Class
