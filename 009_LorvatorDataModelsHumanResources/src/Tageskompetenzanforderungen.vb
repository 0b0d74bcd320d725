''' <summary>
''' Holds one staffing requirement for one competence on one date, with no logic of its own. It
''' names the business, department, workplace and competence, and gives a start and end time. It
''' also sets how many people are needed and the minimum and desired competence values. QuellTyp
''' records where the requirement came from, using the codes in its own comment: 0, 1 or 2. QuellUID
''' is nullable, so a requirement can carry no source id. The Overridable navigation properties
''' reach the related department, workplace, business and property records.
''' </summary>
Public Class Tageskompetenzanforderungen

    Public Property AnforderungUID As Guid

#Region "Herkunft Tagesanforderungen"

    Public Property BetriebUID As Guid

    Public Property AbteilungUID As Guid

    Public Property ArbeitsplatzUID As Guid

    Public Property KompetenzUID As Guid

    Public Property Datum As DateTime

    Public Property Startzeit As TimeSpan

    Public Property Endzeit As TimeSpan

    Public Property Notwendigkeitslevel As Int32

    Public Property Anzahl As Int32

    Public Property KompetenzwertMinimum As Int32

    Public Property KompetenzwertWunsch As Int32

    Public Property Titel As String

    Public Property Kürzel As String

    Public Property MinimumSumme As Int32

    Public Property Bedarfsinfo As String

    Public Property Notiz As String

    Public Property QuellTyp As Int32
    '0: keine
    '1: TS-Grundinfo
    '2: UE-Zeitraum

    Public Property QuellUID As Guid?

#End Region

#Region "Navigationsproperties"

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property FST_Properties As FST_Properties

#End Region

End Class
