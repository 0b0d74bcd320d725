' Holds a single score as plain data: GUID keys, a link type code, Single-precision Wert and
' Faktor, note text and an Overridable Scoretypen reference.
Partial Public Class ObjektScores
    Public Property ScoreUID As System.Guid
    Public Property TypUID As System.Guid
    Public Property LinkUID As System.Guid
    Public Property LinkTyp As Integer
    Public Property Wert As Single
    Public Property Faktor As Single
    Public Property Notiz As String
    Public Property Kommentar As String

    Public Overridable Property Scoretypen As Scoretypen
End Class
