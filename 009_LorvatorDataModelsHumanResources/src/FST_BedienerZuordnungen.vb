''' <summary>
''' Holds one FST_BedienerZuordnungen record: MitarbeiterUID, BeschäftigungUID, BetriebUID,
''' ArbeitsplatzUID and KostenstelleUID Guids, BestandId and BedienerId integers, a SichtLevel, and
''' a validity range whose GültigAb always has a value while GültigBis may be Nothing. Single
''' references point to ADR_Beschäftigungen, FST_Arbeitsplätze, FST_Betriebe, FST_Kostenstellen,
''' FST_Umsatzbestände and ADR objects.
''' </summary>
Public Class FST_BedienerZuordnungen
    Public Property BedienerZuordnungUID As System.Guid
    Public Property MitarbeiterUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property BestandId As Integer
    Public Property BedienerId As Integer
    Public Property GültigAb As Date
    Public Property GültigBis As Nullable(Of Date)
    Public Property SichtLevel As Integer
    Public Property BetriebUID As System.Guid
    Public Property ArbeitsplatzUID As System.Guid
    Public Property KostenstelleUID As System.Guid

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Kostenstellen As FST_Kostenstellen
    Public Overridable Property FST_Umsatzbestände As FST_Umsatzbestände
    Public Overridable Property ADR As ADR
End Class
