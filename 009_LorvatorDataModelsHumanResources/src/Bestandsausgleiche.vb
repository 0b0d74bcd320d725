' Holds one dated balance adjustment that a user made on a money account, with its amount, an
' integer kind, a creation time and a note.
Imports System

Partial Public Class Bestandsausgleiche

    Public Property AusgleichUID As System.Guid
    Public Property GeldkontoUID As System.Guid
    Public Property BenutzerUID As System.Guid
    Public Property Datum As Date
    ''' <summary>
    ''' Nullable, so an adjustment can be stored without an amount.
    ''' </summary>
    Public Property Ausgleich As Nullable(Of Single)
    Public Property AusgleichTyp As Integer
    Public Property Erstellt As Date
    Public Property Notiz As String

    Public Overridable Property FST_Benutzer As FST_Benutzer
    Public Overridable Property Geldkonten As Geldkonten

End Class
