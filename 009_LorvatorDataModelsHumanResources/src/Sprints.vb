Imports System.ComponentModel.DataAnnotations

Partial Public Class Sprints

    ''' <summary>
    ''' Entity Framework needs this constructor to materialize rows; it leaves SprintUID empty and
    ''' Bezeichnung unset.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Direkter Konstruktor, der die Pflichtfelder festsetzt
    ''' </summary>
    ''' <param name="business">Der BetriebId an dem der Sprint beginnen soll</param>
    ''' <param name="department">Die AbteilungId an der der Sprint beginnen soll</param>
    ''' <remarks>Wenn dies nicht zu der Korrekten Abteilung mit dem korrekten Betrieb geht kommt es im Anschluss zu Fehlern</remarks>
    Public Sub New(business As Guid, department As Guid, Optional sortId As Integer = 1)
        Me.AbteilungUID = department
        Me.BetriebUID = business
        Me.Bezeichnung = "Neuer Sprint"
        Me.SortId = sortId
        ' Each call draws a fresh Guid, so callers never supply the key.
        Me.SprintUID = Guid.NewGuid
    End Sub
End Class
