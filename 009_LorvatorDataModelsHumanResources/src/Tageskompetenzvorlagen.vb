''' <summary>
''' Describes a reusable competence requirement, with no logic of its own. It carries the same
''' requirement fields as Tageskompetenzanforderungen: competence, start and end time, Anzahl,
''' Notwendigkeitslevel, and minimum and desired values. It adds rules for when it applies: a
''' validity range from GültigVon to an optional GültigBis, one Boolean flag per weekday from Mo to
''' So, the FT and TvFT flags, and minimum offsets to opening start and end. The nullable Zeitraum
''' ids and SetUID are optional links to a category, group, period and TageskompetenzenVorlagensets,
''' and that set's collection holds these templates. Typ picks the requirement source using the
''' codes in its comment. [Do] is bracketed because Do is a Visual Basic keyword.
''' </summary>
Public Class Tageskompetenzvorlagen

    Public Property VorlageUID As Guid

    Public Property FirmaUID As Guid

    Public Property BetriebUID As Guid

    Public Property AbteilungUID As Guid

    Public Property ArbeitsplatzUID As Guid

    Public Property TätigkeitUID As Guid

    Public Property KompetenzUID As Guid

    Public Property ZeitraumkategorieUID As Guid?

    Public Property ZeitraumgruppeUID As Guid?

    Public Property ZeitraumUID As Guid?

    Public Property SetUID As Guid?

    Public Property Bezeichnung As String

    Public Property Kürzel As String

    Public Property SortId As Int32

    Public Property Farbe As Int32

    Public Property GültigVon As Date

    Public Property GültigBis As Date?

    Public Property Mo As Boolean

    Public Property Di As Boolean

    Public Property Mi As Boolean

    Public Property [Do] As Boolean

    Public Property Fr As Boolean

    Public Property Sa As Boolean

    Public Property So As Boolean

    Public Property FT As Boolean

    Public Property TvFT As Boolean

    Public Property Startzeit As TimeSpan

    Public Property Endzeit As TimeSpan

    Public Property MindestDifferenzÖffnungsStart As Int32

    Public Property MindestDifferenzÖffnungsEnde As Int32

    Public Property Notwendigkeitslevel As Int32

    Public Property Anzahl As Int32

    Public Property KompetenzwertMinimum As Int32

    Public Property KompetenzwertWunsch As Int32

    Public Property Typ As Int32
    '0: Kompetenzanforderung aus MA-Event
    '1: Kompetenzanforderung aus Tagestruktur und Ausschreibungen
    '2: Kompetenzanforderung nur aus Tagestruktur
    '3: Kompetenzanforderung nur aus Ausschreibungen

#Region "Navigationsproperties"

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Arbeitsplätze As FST_Arbeitsplätze

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property FST_Firmen As FST_Firmen

    Public Overridable Property FST_Properties As FST_Properties

    Public Overridable Property FST_Tätigkeiten As FST_Tätigkeiten

    Public Overridable Property Gruppen As Gruppen

    Public Overridable Property Kategorien As Kategorien

    Public Overridable Property TageskompetenzenVorlagensets As TageskompetenzenVorlagensets

    Public Overridable Property Zeiträume As Zeiträume

#End Region

End Class
