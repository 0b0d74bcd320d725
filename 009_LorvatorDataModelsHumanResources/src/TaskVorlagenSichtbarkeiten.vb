' Links one template to one FST_Betriebe and one FST_Abteilungen entry through three non-nullable
' Guid keys, each paired with a navigation property.
Option Strict On
Option Explicit On


Public Class TaskVorlagenSichtbarkeiten

    Public Property SichtbarkeitUID As Guid 'SichtbarkeitUID
    Public Property VorlageUID As Guid 'VorlageUID
    Public Property BetriebUID As Guid 'BetriebUID
    Public Property AbteilungUID As Guid 'AbteilungUID

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property TaskVorlagen As TaskVorlagen

End Class
