' Record holding a value, a factor and a separately stored factored value, tied by Guid to a run,
' an employment and a model. It owns child collections of sources and bookings.
Imports System.Collections.Generic

Public Class Abrechnungen
    ''' <summary>
    ''' Both collections start as empty HashSets, so callers can add children without first checking
    ''' for Nothing.
    ''' </summary>
    Public Sub New()
        Me.Abrechnungsquellen = New HashSet(Of Abrechnungsquellen)()
        Me.Buchungen = New HashSet(Of Buchungen)()
    End Sub

    Public Property AbrechnungUID As System.Guid
    Public Property LaufUID As System.Guid
    Public Property BeschäftigungUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property Wert As Decimal
    Public Property Faktor As Single
    ''' <summary>
    ''' Stored on its own; nothing in this class keeps it equal to Wert times Faktor.
    ''' </summary>
    Public Property FaktorisierterWert As Decimal
    Public Property ErstelltAm As Date
    Public Property Kostenträgernummer As String
    Public Property Kostenstellennummer As Integer

    Public Overridable Property Abrechnungsläufe As Abrechnungsläufe
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle
    Public Overridable Property Abrechnungsquellen As ICollection(Of Abrechnungsquellen)
    Public Overridable Property Buchungen As ICollection(Of Buchungen)

End Class
