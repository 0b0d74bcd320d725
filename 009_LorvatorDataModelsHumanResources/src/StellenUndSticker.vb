''' <summary>
''' Plain data classes describing job positions, their requirements and questionnaires, and stickers
''' attached to employments, with no logic or validation of their own. Each class pairs Guid key
''' fields with Overridable reference or collection properties that point at related classes by
''' matching names, such as StelleUID with Stellen. Collection properties start as empty HashSets,
''' so a newly created instance never holds Nothing there. Callers alone must keep keys and
''' references consistent, since setting one never updates the other.
''' </summary>
Public Class Stellen
    Public Property StelleUID As System.Guid
    Public Property BerufUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property BezeichnungLang As String
    Public Property Notiz As String
    Public Property Anzahl As Integer
    ''' <summary>
    ''' Beginn is not nullable and defaults to DateTime.MinValue when never set, while Ende may stay
    ''' Nothing for a position without an end date.
    ''' </summary>
    Public Property Beginn As System.DateTime
    Public Property Ende As Nullable(Of System.DateTime)
    ''' <summary>
    ''' The minimum and maximum weekly hours are stored independently, so nothing here stops Min
    ''' from exceeding Max.
    ''' </summary>
    Public Property UmfangWochenstundenMin As Decimal
    Public Property UmfangWochenstundenMax As Decimal
    Public Property UmfangText As String
    Public Property Mitarbeiterkategorie As Integer
    Public Property Sichtbarkeitslevel As Integer
    Public Property AusschreibungAb As System.DateTime
    ''' <summary>
    ''' As with Ende, a Nothing value leaves the posting period open-ended, while AusschreibungAb
    ''' always holds a date.
    ''' </summary>
    Public Property AusschreibungBis As Nullable(Of System.DateTime)
    Public Property KachelGruppe As String
    Public Property KachelSort As Integer
    Public Property KachelTitel As String
    Public Property KachelText As String
    Public Property StatusUID As System.Guid

    Public Overridable Property Berufe As Berufe
    ''' <summary>
    ''' None of these classes overrides Equals or GetHashCode, so each set compares members by
    ''' reference: two separate objects with the same key can both be added.
    ''' </summary>
    Public Overridable Property Ausschreibungen As ICollection(Of Ausschreibungen) = New HashSet(Of Ausschreibungen)
    Public Overridable Property AusschreibungsBeschreibungen As ICollection(Of AusschreibungsBeschreibungen) = New HashSet(Of AusschreibungsBeschreibungen)
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property Stellenanforderungen As ICollection(Of Stellenanforderungen) = New HashSet(Of Stellenanforderungen)
    Public Overridable Property Stellenfragebögen As ICollection(Of Stellenfragebögen) = New HashSet(Of Stellenfragebögen)
    Public Overridable Property Bewerbungen As ICollection(Of Bewerbungen) = New HashSet(Of Bewerbungen)
    Public Overridable Property Statuswerte As Statuswerte

End Class


Public Class Stellenanforderungen
    Public Property AnforderungUID As System.Guid
    Public Property StelleUID As System.Guid
    ''' <summary>
    ''' These Guid keys are nullable, so a requirement may exist without a linked competence, symbol
    ''' or metadata record, and the matching reference properties may then be Nothing.
    ''' </summary>
    Public Property KompetenzUID As Nullable(Of System.Guid)
    Public Property SymbolUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    ''' <summary>
    ''' MinWert and MaxWert form a range whose order is not checked in this class.
    ''' </summary>
    Public Property MinWert As Integer
    Public Property MaxWert As Integer
    Public Property Notwendigkeit As Integer
    Public Property Notiz As String
    Public Property AnforderungMetadatenUID As Nullable(Of System.Guid)

    Public Overridable Property Bewerberanforderungen As ICollection(Of Bewerberanforderungen) = New HashSet(Of Bewerberanforderungen)
    Public Overridable Property FST_Properties As FST_Properties
    Public Overridable Property Symbole As Symbole
    Public Overridable Property Stellen As Stellen
    Public Overridable Property Bewerbereigenschaften As ICollection(Of Bewerbereigenschaften) = New HashSet(Of Bewerbereigenschaften)
    Public Overridable Property Anforderungen As Anforderungen

End Class

Public Class Stellenfragebögen
    Public Property StellenfragebogenUID As System.Guid
    Public Property FragebogenUID As System.Guid
    Public Property StelleUID As System.Guid
    Public Property SortId As Integer
    Public Property Wichtigkeit As Integer
    Public Property Notiz As String

    Public Overridable Property Fragebögen As Fragebögen
    Public Overridable Property Stellen As Stellen

End Class

Public Class Sticker
    Public Property StickerUID As System.Guid
    Public Property SymbolUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Antworttyp As Integer
    Public Property Wert As Integer
    ''' <summary>
    ''' Either end of the validity period may be Nothing, and no check here keeps GültigVon before
    ''' GültigBis.
    ''' </summary>
    Public Property GültigVon As Nullable(Of System.DateTime)
    Public Property GültigBis As Nullable(Of System.DateTime)

    Public Overridable Property Symbole As Symbole
    Public Overridable Property StickerLinks As ICollection(Of StickerLinks) = New HashSet(Of StickerLinks)

End Class

Public Class StickerLinks
    Public Property ZuweisungUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property StickerUID As System.Guid
    ''' <summary>
    ''' Only BeschäftigungUID and StickerUID have matching reference properties below; LinkUID and
    ''' LinkTyp are stored as plain values with no related object.
    ''' </summary>
    Public Property LinkUID As System.Guid
    Public Property LinkTyp As Integer
    Public Property Notiz As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Sticker As Sticker

End Class
