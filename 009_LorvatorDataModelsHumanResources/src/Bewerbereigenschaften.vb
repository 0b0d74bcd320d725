' Holds one named, scored property of an application, which may also be tied to a requirement and
' a competence record.
Imports System

Partial Public Class Bewerbereigenschaften

    Public Property EigenschaftUID As System.Guid
    Public Property BewerbungUID As System.Guid
    ''' <summary>
    ''' Both of these keys may be Nothing, so a property need not refer to a requirement or a
    ''' competence.
    ''' </summary>
    Public Property AnforderungUID As Nullable(Of System.Guid)
    Public Property KompetenzUID As Nullable(Of System.Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Punkte As Integer
    Public Property Anforderung As Integer
    Public Property Notiz As String

    Public Overridable Property Bewerbungen As Bewerbungen
    Public Overridable Property FST_Properties As FST_Properties
    Public Overridable Property Stellenanforderungen As Stellenanforderungen

End Class
