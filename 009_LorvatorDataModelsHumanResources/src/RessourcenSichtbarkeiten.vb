''' <summary>
''' Links one resource to one FST_Betriebe row and one FST_Abteilungen row; all three keys are
''' required Guids, unlike the nullable keys in the other classes.
''' </summary>
Public Class RessourcenSichtbarkeiten

    Public Property SichtbarkeitUID As Guid

    Public Property RessourceUID As Guid

    Public Property BetriebUID As Guid

    Public Property AbteilungUID As Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property Ressourcen As Ressourcen

End Class
