''' <summary>
''' Record linking two Guid-identified items, each with its own integer link type, and tagging the
''' link with a type and a level.
''' </summary>
Public Class Abhängigkeiten
    Public Property ZuweisungUID As System.Guid
    Public Property LinkTyp1 As Integer
    Public Property LinkTyp2 As Integer
    Public Property Abhängigkeitstyp As Integer
    Public Property Notwendigkeitslevel As Integer
    Public Property LinkUID1 As System.Guid
    Public Property LinkUID2 As System.Guid
End Class
