''' <summary>
''' Holds one record keyed by an Integer BestandId, with Guid links to one Betrieb and one
''' Kostenstelle and matching single references. Its three collections start as empty HashSets, so a
''' new instance can be enumerated or filled without null checks.
''' </summary>
Public Class FST_Umsatzbestände

  Public Property BestandId As Integer
  Public Property BetriebUID As System.Guid
  Public Property KostenstelleUID As System.Guid
  Public Property Bezeichnung As String
  Public Property SortId As Integer

  Public Overridable Property FST_BedienerZuordnungen As ICollection(Of FST_BedienerZuordnungen) = New HashSet(Of FST_BedienerZuordnungen)
  Public Overridable Property FST_Betriebe As FST_Betriebe
  Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
  Public Overridable Property ZeitraumUmsätze As ICollection(Of ZeitraumUmsätze) = New HashSet(Of ZeitraumUmsätze)
  Public Overridable Property ZeitraumUmsätzeMatching As ICollection(Of ZeitraumUmsätzeMatching) = New HashSet(Of ZeitraumUmsätzeMatching)

End Class
