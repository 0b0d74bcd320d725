' Plain data class for one cockpit column: table, column number, title and three integer period
' settings.
Imports System

Public Class CockpitSpalten
    Public Property SpalteUID As Guid
    Public Property Tabelle As Integer
    Public Property SpaltenNr As Integer
    Public Property Titel As String
    Public Property ZeitraumTyp As Integer
    Public Property ZeitraumVersatz As Integer
    Public Property Umfang As Integer

End Class
