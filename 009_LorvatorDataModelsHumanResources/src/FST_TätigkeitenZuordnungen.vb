''' <summary>
''' Links one FST_Tätigkeiten, one FST_Betriebe and one FST_Abteilungen, each held as a Guid and as
''' an object reference.
''' </summary>
Public Class FST_TätigkeitenZuordnungen

  Public Property TätigkeitUID As System.Guid
  Public Property BetriebUID As System.Guid
  Public Property AbteilungUID As System.Guid

  Public Overridable Property FST_Abteilungen As FST_Abteilungen
  Public Overridable Property FST_Betriebe As FST_Betriebe
  Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten

End Class
