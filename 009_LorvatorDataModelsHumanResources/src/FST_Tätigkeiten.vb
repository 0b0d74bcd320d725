''' <summary>
''' Holds one record with both a Guid TätigkeitUID and an Integer TätigkeitId, plus scalar fields
''' such as Bezeichnung, Kürzel, Farbe, SortId, Zeitkontofaktor and Storno. ImportNummer,
''' ExportNummer, Kostennummer and GLKontoUID are Nullable, so Nothing means no value is set, while
''' ListengruppeUID is a plain Guid that always holds some value. FST_Listengruppen and GLKonten are
''' single Overridable object references, and every other Overridable property is a collection that
''' starts as an empty HashSet. A new instance can therefore be enumerated or filled without a null
''' check, and each set drops duplicates under its element type's equality. ADR_Beschäftigungen and
''' ADR_Beschäftigungen1 are two separate collections of the same type.
''' </summary>
Public Class FST_Tätigkeiten

  Public Property TätigkeitUID As System.Guid
  Public Property TätigkeitId As Integer
  Public Property Bezeichnung As String
  Public Property Zeitkontofaktor As Double
  Public Property Farbe As Integer
  Public Property SortId As Integer
  Public Property Kürzel As String
  Public Property ImportNummer As Nullable(Of Integer)
  Public Property ExportNummer As Nullable(Of Integer)
  Public Property Kostennummer As Nullable(Of Integer)
  Public Property Auswertungsebene As Integer
  Public Property ListengruppeUID As System.Guid
  Public Property ListengruppeQuelle As Integer
  Public Property Storno As Boolean
  Public Property GLKontoUID As Nullable(Of System.Guid)

  Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
  Public Overridable Property ADR_Beschäftigungen1 As ICollection(Of ADR_Beschäftigungen) = New HashSet(Of ADR_Beschäftigungen)
  Public Overridable Property ADR_Einsetzbarkeiten As ICollection(Of ADR_Einsetzbarkeiten) = New HashSet(Of ADR_Einsetzbarkeiten)
  Public Overridable Property ADR_SollzeitenAusnahmen As ICollection(Of ADR_SollzeitenAusnahmen) = New HashSet(Of ADR_SollzeitenAusnahmen)
  Public Overridable Property ADR_Zeiten As ICollection(Of ADR_Zeiten) = New HashSet(Of ADR_Zeiten)
  Public Overridable Property FST_Listengruppen As FST_Listengruppen
  Public Overridable Property FST_TätigkeitenZuordnungen As ICollection(Of FST_TätigkeitenZuordnungen) = New HashSet(Of FST_TätigkeitenZuordnungen)
  Public Overridable Property Nachrichtenempfänger As ICollection(Of Nachrichtenempfänger) = New HashSet(Of Nachrichtenempfänger)
  Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe) = New HashSet(Of Standardbedarfe)
  Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen) = New HashSet(Of Tageskompetenzvorlagen)
  Public Overridable Property Pläne As ICollection(Of Pläne) = New HashSet(Of Pläne)
  Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe) = New HashSet(Of Sollbedarfe)
  Public Overridable Property GLKonten As GLKonten
  Public Overridable Property FST_Tätigkeitspreise As ICollection(Of FST_Tätigkeitspreise) = New HashSet(Of FST_Tätigkeitspreise)

End Class
