' Entity classes for period revenue data. ZeitraumUmsätzeMatching is the central record: it
' carries a set of filter fields, a factor, an optional validity range and navigation properties
' to the Betrieb, Kostenstelle and Umsatzbestand it belongs to, plus the Tagesumsatzsummen linked
' to it. The remaining classes are lookup records that share one shape: their own Guid key, a
' BestandId, a numeric source id, a Bezeichnung and a GeändertAm timestamp. The Entity Framework
' spatial import ties these types to Entity Framework.
Imports System.Data.Entity.Spatial
Imports System.ComponentModel.DataAnnotations

Public Class ZeitraumUmsätzeMatching
    ''' <summary>
    ''' Creating the set here means a new instance starts with an empty Tagesumsatzsummen
    ''' collection, so callers can add items without first checking for Nothing.
    ''' </summary>
    Public Sub New()
        Tagesumsatzsummen = New HashSet(Of Tagesumsatzsummen)()
    End Sub

    Public Property MatchingUID As Guid
    Public Property Bezeichnung As String
    Public Property Gruppe As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property BestandId As Integer
    Public Property BetriebNr As Integer?
    ''' <summary>
    ''' Each filter dimension, from Kostenstelle down to Zahlweg, pairs a non-nullable Integer
    ''' operator with two nullable ids; an operator left unset reads as 0, while an unset id stays
    ''' Nothing.
    ''' </summary>
    Public Property KostenstelleOperator As Integer
    Public Property KostenstelleId1 As Integer?
    Public Property KostenstelleId2 As Integer?
    Public Property TischOperator As Integer
    Public Property TischId1 As Integer?
    Public Property TischId2 As Integer?
    Public Property KassenOperator As Integer
    Public Property KassenId1 As Integer?
    Public Property KassenId2 As Integer?
    Public Property RaumOperator As Integer
    Public Property RaumId1 As Integer?
    Public Property RaumId2 As Integer?
    Public Property BedienerOperator As Integer
    Public Property BedienerId1 As Integer?
    Public Property BedienerId2 As Integer?
    Public Property ArtikelOperator As Integer
    Public Property ArtikelId1 As Integer?
    Public Property ArtikelId2 As Integer?
    Public Property WarengruppeOperator As Integer
    Public Property WarengruppeId1 As Integer?
    Public Property WarengruppeId2 As Integer?
    Public Property HauptgruppeOperator As Integer
    Public Property HauptgruppeId1 As Integer?
    Public Property HauptgruppeId2 As Integer?
    Public Property KategorieOperator As Integer
    Public Property KategorieId1 As Integer?
    Public Property KategorieId2 As Integer?
    Public Property ProtelKontoOperator As Integer
    Public Property ProtelKontoId1 As Integer?
    Public Property ProtelKontoId2 As Integer?
    Public Property ZahlwegOperator As Integer
    Public Property ZahlwegId1 As Integer?
    Public Property ZahlwegId2 As Integer?
    Public Property BetriebUID As Guid
    Public Property KostenstelleUID As Guid
    ''' <summary>
    ''' Faktor is a Double and defaults to 0 when not assigned.
    ''' </summary>
    Public Property Faktor As Double
    ''' <summary>
    ''' Both bounds are nullable, so a record can be stored with one or both ends of its validity
    ''' range left empty.
    ''' </summary>
    Public Property GültigVon As Date?
    Public Property GültigBis As Date?
    Public Property Aktiv As Boolean
    ''' <summary>
    ''' Marking navigation properties Overridable lets Entity Framework override them in its
    ''' generated proxies, for example to support lazy loading.
    ''' </summary>
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
    Public Overridable Property FST_Umsatzbestände As FST_Umsatzbestände
    Public Overridable Property Tagesumsatzsummen As ICollection(Of Tagesumsatzsummen)
End Class
''' <summary>
''' Unlike the matching record, these lookup classes hold no navigation properties, only scalar
''' fields keyed by their own Guid.
''' </summary>
Public Class ZeitraumUmsätzeProtelKonten
    Public Property ImportProtelKontoUID As Guid
    Public Property BestandId As Integer
    Public Property ProtelKontoId As Integer
    Public Property Bezeichnung As String
    ''' <summary>
    ''' GeändertAm is a non-nullable Date, so a record saved without setting it holds Date.MinValue.
    ''' </summary>
    Public Property GeändertAm As Date
End Class

Public Class ZeitraumUmsätzeRaumGruppen
    Public Property ImportRaumGruppeUID As Guid
    Public Property BestandId As Integer
    Public Property RaumGruppeId As Integer
    Public Property Bezeichnung As String
    Public Property GeändertAm As Date
End Class

Public Class ZeitraumUmsätzeRaumKategorien
    Public Property ImportRaumKategorieUID As Guid
    Public Property BestandId As Integer
    Public Property RaumKategorieId As Integer
    Public Property Bezeichnung As String
    Public Property GeändertAm As Date
End Class

Public Class ZeitraumUmsätzeReservierungen
    Public Property ImportReservierungUID As Guid
    Public Property BestandId As Integer
    Public Property ReservierungId As Integer
    Public Property Bezeichnung As String
    Public Property GeändertAm As Date
End Class

Public Class ZeitraumUmsätzeRäume
    Public Property ImportRaumUID As Guid
    Public Property BestandId As Integer
    Public Property RaumId As Integer
    Public Property Bezeichnung As String
    Public Property GeändertAm As Date
End Class

Public Class ZeitraumUmsätzeTische
    Public Property ImportTischUID As Guid
    Public Property BestandId As Integer
    Public Property TischId As Integer
    Public Property Bezeichnung As String
    Public Property GeändertAm As Date
End Class
