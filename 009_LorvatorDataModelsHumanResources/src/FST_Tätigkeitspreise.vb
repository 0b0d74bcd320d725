''' <summary>
''' Holds one price record keyed by PreisUID, with Guid links to a Beschäftigung, Tätigkeit,
''' Arbeitsplatz and Betrieb and with an optional ListengruppeUID and PartnerUID. GültigAb is a
''' DateTime, and the cost and price amounts are Single, so they hold about seven significant digits
''' and no exact decimals.
''' </summary>
Public Class FST_Tätigkeitspreise

  Public Property PreisUID As System.Guid
  Public Property BeschäftigungUID As System.Guid
  Public Property TätigkeitUID As System.Guid
  Public Property ArbeitsplatzUID As System.Guid
  Public Property BetriebUID As System.Guid
  Public Property ListengruppeUID As Nullable(Of System.Guid)
  Public Property PartnerUID As Nullable(Of System.Guid)
  Public Property GültigAb As DateTime
  Public Property Stundenkosten As Single
  Public Property PreisNormal As Single
  Public Property PreisStaffel1 As Single
  Public Property PreisStaffel2 As Single
  Public Property PreisStaffel3 As Single

  Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
  Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
  Public Overridable Property FST_Betriebe As FST_Betriebe
  Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten
  Public Overridable Property Kunden As Kunden

End Class
