''' <summary>
''' Holds one FST_Arbeitsplätze record: Guid and integer identifiers, display fields, BetriebUID,
''' AbteilungUID and KostenstelleUID Guids with single references of the matching FST_ types, seven
''' Double pbudget values, an Icon byte array, a Storno flag and an optional LocationUID. Every
''' collection property starts as an empty HashSet, so code can add items to a fresh instance
''' without a Nothing check. The Guid keys are not nullable, so each holds Guid.Empty until it is
''' set, while Vergleichsnummer and LocationUID may stay Nothing.
''' </summary>
Public Class FST_Arbeitsplätze
    Public Property ArbeitsplatzUID As System.Guid
    Public Property ArbeitsplatzId As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Bemerkung As String
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property KostenstelleUID As System.Guid
    Public Property Vergleichsnummer As Nullable(Of Integer)
    Public Property pbudgetmo As Double
    Public Property pbudgetdi As Double
    Public Property pbudgetmi As Double
    Public Property pbudgetdo As Double
    Public Property pbudgetfr As Double
    Public Property pbudgetsa As Double
    Public Property pbudgetso As Double
    Public Property Icon As Byte()
    Public Property Storno As Boolean
    ''' <summary>
    ''' Unlike BetriebUID, AbteilungUID and KostenstelleUID, this key is nullable, so Nothing is a
    ''' valid stored value and readers must check HasValue before using it.
    ''' </summary>
    Public Property LocationUID As Nullable(Of Guid)

    ''' <summary>
    ''' ADR_Beschäftigungen and ADR_Beschäftigungen1 are separate HashSet instances of the same
    ''' type, so an item added to one does not appear in the other, and code must pick the intended
    ''' property.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Beschäftigungen1 As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Einsetzbarkeiten As ICollection(Of ADR_Einsetzbarkeiten) = New HashSet(Of ADR_Einsetzbarkeiten)
    Public Overridable Property ADR_SollzeitenAusnahmen As ICollection(Of ADR_SollzeitenAusnahmen) = New HashSet(Of ADR_SollzeitenAusnahmen)
    Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten) = New HashSet(Of ADR_Zeiten)
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_BedienerZuordnungen As ICollection(Of FST_BedienerZuordnungen) = New HashSet(Of FST_BedienerZuordnungen)
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
    Public Overridable Property Kompetenzanforderungen As ICollection(Of Kompetenzanforderungen) = New HashSet(Of Kompetenzanforderungen)
    Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger) = New HashSet(Of Nachrichtenempfänger)
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe) = New HashSet(Of Standardbedarfe)
    Public Overridable Property UmsatzVorcasts As ICollection(Of UmsatzVorcasts) = New HashSet(Of UmsatzVorcasts)
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen) = New HashSet(Of Tageskompetenzvorlagen)
    Public Overridable Property Tageskompetenzanforderungen As ICollection(Of Tageskompetenzanforderungen) = New HashSet(Of Tageskompetenzanforderungen)

    Public Overridable Property Locations As Locations
    Public Overridable Property Pläne As ICollection(Of Pläne) = New HashSet(Of Pläne)
    Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe) = New HashSet(Of Sollbedarfe)
    Public Overridable Property FST_Tätigkeitspreise As ICollection(Of FST_Tätigkeitspreise) = New HashSet(Of FST_Tätigkeitspreise)
End Class
