' Holds one answer template: a Guid key, texts, type, number, ordering, colour, Decimal points and
' a STORNO flag, with a reference to its AntwortvorlagenModelle.
Imports System

Public Class Antwortvorlagen
    Public Property VorlageUID As System.Guid
    Public Property ModellUID As System.Guid
    Public Property Bezeichnung As String
    Public Property AntwortTyp As Integer
    Public Property AntwortText As String
    Public Property Kürzel As String
    Public Property AntwortZahl As Integer
    Public Property SortId As Integer
    Public Property Farbe As Integer
    ''' <summary>
    ''' Decimal keeps fractional point values exact rather than binary-rounded.
    ''' </summary>
    Public Property Punkte As Decimal
    Public Property Buchstabe As String
    Public Property STORNO As Boolean
    Public Property Titel As String
    Public Property LeiterAntwortText As String

    Public Overridable Property AntwortvorlagenModelle As AntwortvorlagenModelle

End Class
