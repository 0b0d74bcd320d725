' Record that links one task set to one Betrieb and one Abteilung. It holds each Guid key beside
' an Overridable reference to the linked object.
Imports System.ComponentModel.DataAnnotations
Public Class TaskSetSichtbarkeiten

    Public Property SichtbarkeitUID As System.Guid
    Public Property TaskSetUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid

    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property TaskSets As TaskSets

End Class
