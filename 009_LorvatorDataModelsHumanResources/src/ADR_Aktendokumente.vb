Imports System.ComponentModel.DataAnnotations.Schema


''' <summary>
''' A document in an employment's personnel file. Two navigations target ADR_Beschäftigungen.
''' ADR_Beschäftigungen points to the employment the file belongs to. ADR_Beschäftigungen1 points to
''' the creator held in ErstellerUID. Keep these two pairs apart when changing either key or
''' navigation. BeschäftigungUID and ErstellerUID are non-nullable and therefore always required.
''' The category, group, object and application keys are nullable, so those links may be left empty.
''' Basisordner and DokumentTyp are plain Integer codes without an enum.
''' </summary>
Public Class ADR_Aktendokumente

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zu Beschäftigung
    ''' </summary>
    <DatabaseGeneratedAttribute(DatabaseGeneratedOption.Identity)> _
    Public Property DokumentUID() As System.Guid


    ''' <summary>
    ''' Beschäftigungsschlüssel
    ''' </summary>
    Public Property BeschäftigungUID() As System.Guid

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zur verwaltenden Beschäftigung
    ''' </summary>
    Public Property ErstellerUID() As System.Guid

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zur Kategorie
    ''' </summary>
    Public Property KategorieUID() As Nullable(Of Guid)

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zur Gruppe
    ''' </summary>
    Public Property GruppeUID() As Nullable(Of Guid)

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zum Objekt
    ''' </summary>
    Public Property ObjektUID() As Nullable(Of Guid)

    ''' <summary>
    ''' Bezeichnung
    ''' </summary>
    Public Property Bezeichnung() As String

    ''' <summary>
    ''' Kürzel
    ''' </summary>
    Public Property Kürzel() As String


    ''' <summary>
    ''' etwaige Sonderablagen (z. B.:Lohnabrechnung)
    ''' </summary>
    Public Property Basisordner() As Integer


    ''' <summary>
    ''' Datei- bzw. Dokumenttyp
    ''' </summary>
    Public Property DokumentTyp() As Integer


    ''' <summary>
    ''' Pfad zur Datei bzw. Dokument
    ''' </summary>
    Public Property DokumentPfad() As String


    ''' <summary>
    ''' Sichtbarkeitsstufe
    ''' </summary>
    Public Property Sichtbarkeitslevel() As Integer

    ''' <summary>
    ''' Datum der Anlage
    ''' </summary>
    Public Property Datum() As Date

    ''' <summary>
    ''' Erstellungsdatum
    ''' </summary>
    Public Property ErstelltAm() As Date

    ''' <summary>
    ''' Notizen
    ''' </summary>
    Public Property Notiz() As String

    ''' <summary>
    ''' Bemerkung
    ''' </summary>
    Public Property Bemerkung() As String

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zur Beschäftigung bei Bewerbungsunterlagen
    ''' </summary>
    Public Property BewerbungUID() As Nullable(Of Guid)

    ''' <summary>
    ''' Verweisnavigation zur Beschäftigung
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen() As ADR_Beschäftigungen

    ''' <summary>
    ''' Verweisnavigation zum Ersteller (denormalisierte Beschäftigung)
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen1() As ADR_Beschäftigungen

    ''' <summary>
    ''' Verweisnavigation zum Binären Objekt
    ''' </summary>
    Public Overridable Property BinäreObjekte() As BinäreObjekte

    ''' <summary>
    ''' Verweisnavigation zur Gruppe
    ''' </summary>
    Public Overridable Property Gruppen() As Gruppen

    ''' <summary>
    ''' Verweisnavigation zur Kategorie
    ''' </summary>
    Public Overridable Property Kategorien() As Kategorien

    ''' <summary>
    ''' Verweisnavigation zur Bewerbung
    ''' </summary>
    Public Overridable Property Bewerbungen() As Bewerbungen


End Class
