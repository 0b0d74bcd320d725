' Holds one record identified by a Guid, with optional Guid references, text, ordering, colour and
' dashboard values, numeric classification fields and an optional date range. Single references
' and eight collections link it to other record types, and the constructor prepares those
' collections.
Partial Public Class GLKonten
    ''' <summary>
    ''' Gives every collection property an empty HashSet, so callers can add items at once without
    ''' null checks; the four single references stay Nothing until assigned.
    ''' </summary>
    Public Sub New()
        Me.Konten = New HashSet(Of Konten)
        Me.Vorgangsartikel = New HashSet(Of Vorgangsartikel)
        Me.Verträge = New HashSet(Of Verträge)
        Me.FST_Vertragsartikel = New HashSet(Of FST_Vertragsartikel)
        Me.ADR_Zeiten = New HashSet(Of ADR_Zeiten)
        Me.FST_Tätigkeiten = New HashSet(Of FST_Tätigkeiten)
        Me.Pläne = New HashSet(Of Pläne)
        Me.Buchungen = New HashSet(Of Buchungen)
    End Sub

    Public Property GLKontoUID As Guid
    ''' <summary>
    ''' These are nullable, unlike GLKontoUID, so they may hold no value.
    ''' </summary>
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property SymbolUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property DashboardZeile As Integer
    Public Property DashboardText As String
    Public Property Notiz As String
    Public Property Hinweis As String
    Public Property TypUID As Nullable(Of Guid)
    Public Property Nr As Integer
    Public Property AustauschId As Integer
    Public Property Ergebnisklasse As Integer
    Public Property Klasse As Integer
    ''' <summary>
    ''' Single keeps about seven significant digits, so the factor is stored only approximately.
    ''' </summary>
    Public Property Ergebnisfaktor As Single
    Public Property Operativlevel As Integer
    Public Property Ergebniskonto As Nullable(Of Integer)
    Public Property Protelkonto As Nullable(Of Integer)
    Public Property GültigVon As Nullable(Of Date)
    Public Property GültigBis As Nullable(Of Date)

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Symbole As Symbole
    ''' <summary>
    ''' Typed as ICollection, so any collection may be assigned here, replacing the set created in
    ''' the constructor.
    ''' </summary>
    Public Overridable Property Konten As ICollection(Of Konten)
    Public Overridable Property Vorgangsartikel As ICollection(Of Vorgangsartikel)
    Public Overridable Property Verträge As ICollection(Of Verträge)
    Public Overridable Property FST_Vertragsartikel As ICollection(Of FST_Vertragsartikel)
    Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten)
    Public Overridable Property FST_Tätigkeiten As ICollection(Of FST_Tätigkeiten)
    Public Overridable Property Pläne As ICollection(Of Pläne)
    Public Overridable Property Typen As Typen
    Public Overridable Property Buchungen As ICollection(Of Buchungen)
End Class
