' Describes one dated record with a priority, Aktiv and Storno flags, and Guid links to a group
' and a category, each also exposed as a reference. The constructor starts the assignments
' collection as an empty HashSet.
Imports System.ComponentModel.DataAnnotations

Public Class FST_Sondertage

    Sub New()
        Me.FST_SondertageZuordnungen = New HashSet(Of FST_SondertageZuordnungen)
    End Sub

    Public Property SondertagUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Datum As Date
    Public Property Priorität As Integer
    ''' <summary>
    ''' Both Guid links are non-nullable, so a record always carries a value for each; an unset one
    ''' stays Guid.Empty.
    ''' </summary>
    Public Property SondertageKategorieUID As Guid
    Public Property SondertageGruppeUID As Guid
    Public Property Aktiv As Boolean
    Public Property Farbe As Integer
    Public Property Bemerkung As String
    Public Property Storno As Boolean

    Public Overridable Property FST_SondertageGruppen As FST_SondertageGruppen
    Public Overridable Property FST_SondertageKategorien As FST_SondertageKategorien
    Public Overridable Property FST_SondertageZuordnungen As ICollection(Of FST_SondertageZuordnungen)

End Class
