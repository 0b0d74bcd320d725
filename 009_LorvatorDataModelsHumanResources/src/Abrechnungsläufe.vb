' Record for a run over a Von to Bis date range, with a status and an optional export month and
' year. It owns a collection of Abrechnungen and refers to a company, a type and
' ADR_Beschäftigungen.
Imports System.Collections.Generic

Public Class Abrechnungsläufe
    ''' <summary>
    ''' The collection starts empty, so a new run has no children rather than Nothing.
    ''' </summary>
    Public Sub New()
        Me.Abrechnungen = New HashSet(Of Abrechnungen)()
    End Sub

    Public Property AbrechnungslaufUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property ErstellerUID As System.Guid
    Public Property Bezeichnung As String
    Public Property ErstelltAm As Date
    Public Property Von As Date
    Public Property Bis As Date
    Public Property Status As Integer
    Public Property Beschreibung As String
    ''' <summary>
    ''' Nothing means no export period is set; this class neither pairs month with year nor checks
    ''' their range.
    ''' </summary>
    Public Property Exportmonat As Integer?
    Public Property Exportjahr As Integer?
    Public Property TypUID As System.Guid?

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property Abrechnungen As ICollection(Of Abrechnungen)
    Public Overridable Property Typen As Typen

End Class
