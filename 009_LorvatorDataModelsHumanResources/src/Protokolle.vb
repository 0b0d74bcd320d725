' Holds one log entry tied to another record by the LinkTyp and LinkUID pair, which has no
' navigation here. It has creator and author keys, optional category and status keys, a title,
' text, a Single value and integer flags for priority, marking, visibility and privacy. It also
' holds an optional reminder with its type and an optional creation date, and navigates to
' ADR_Beschäftigungen, Kategorien and Statuswerte.
Partial Public Class Protokolle

#Region " Properties "

    Public Property ProtokolleintragUID As Guid
    Public Property LinkUID As Guid
    Public Property ErstellerUID As Guid
    Public Property VerfasserUID As Guid?
    Public Property KategorieUID As Guid?
    Public Property StatusUID As Guid?
    Public Property LinkTyp As Integer
    Public Property VerfasserTyp As Integer
    Public Property SortId As Integer
    Public Property Titel As String
    Public Property Text As String
    Public Property Wert As Single
    Public Property Prio As Integer
    Public Property Markierung As Integer
    Public Property Sichtbarkeitkeit As Integer
    Public Property Privat As Integer
    Public Property Erinnerung As Date?
    Public Property ErinnerungsTyp As Integer
    Public Property ErstelltAm As Date?
    Public Property InternExtern As Integer
    Public Property AnAnsprechpartnerAusgeben As Integer

#End Region 'Properties

#Region " Navigations "

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property Kategorien As Kategorien

    Public Overridable Property Statuswerte As Statuswerte

#End Region 'Navigations

End Class
