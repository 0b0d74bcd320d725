' Links one application to one requirement and stores two integer ratings, Bewerberwert and
' Leiterwert, plus three free-text fields.
Imports System

Partial Public Class Bewerberanforderungen

    Public Property BewerberanforderungUID As System.Guid
    Public Property BewerbungUID As System.Guid
    Public Property AnforderungUID As System.Guid
    Public Property Bewerberwert As Integer
    Public Property Leiterwert As Integer
    Public Property Notiz As String
    Public Property Bemerkung As String
    Public Property Kommentar As String

    Public Overridable Property Stellenanforderungen As Stellenanforderungen
    Public Overridable Property Bewerbungen As Bewerbungen

End Class
