''' <summary>
''' Unlike the other keys, ArbeitswegUID has no DatabaseGenerated attribute. Under Entity
''' Framework's defaults for Guid keys, the caller must assign it before insert, or Guid.Empty is
''' saved. Both validity dates may be empty.
''' </summary>
Public Class ADR_Arbeitswege

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zu Beschäftigung
    ''' </summary>
    Public Property ArbeitswegUID() As System.Guid

    ''' <summary>
    ''' Beschäftigungsschlüssel
    ''' </summary>
    Public Property BeschäftigungUID() As System.Guid

    ''' <summary>
    ''' Pervasiver Zuordnungsschlüssel zu Betrieben
    ''' </summary>
    Public Property BetriebUID() As System.Guid

    ''' <summary>
    ''' Länge des Arbeitswegs
    ''' </summary>
    Public Property Strecke() As Single

    ''' <summary>
    ''' Gültigkeitsbeginn
    ''' </summary>
    Public Property GültigAb() As Nullable(Of Date)


    ''' <summary>
    ''' Gültigkeitsende
    ''' </summary>
    Public Property GültigBis() As Nullable(Of Date)


    ''' <summary>
    ''' Verweisnavigation zur Beschäftigung
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen() As ADR_Beschäftigungen


    ''' <summary>
    ''' Verweisnavigation zum Betrieb
    ''' </summary>
    Public Overridable Property FST_Betriebe() As FST_Betriebe

End Class
