' Data-only record with scalar values, two optional Guid keys and Overridable navigation
' properties to one Gruppen, one Kategorien and many ADR_Fachnoten.
Imports System
Imports System.Collections.Generic

Public Class FST_Fächer
    Public Property FachUID As System.Guid
    ''' <summary>
    ''' Nullable, like GruppeUID, so a record may carry no key here.
    ''' </summary>
    Public Property KategorieUID As Nullable(Of System.Guid)
    Public Property GruppeUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Storno As Boolean
    Public Property Sichtbarkeitslevel As Integer
    Public Property Notiz As String

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property ADR_Fachnoten As ICollection(Of ADR_Fachnoten) = New HashSet(Of ADR_Fachnoten)

End Class
