''' <summary>
''' Records one answer within a FragebogenDurchführungen run, linked by key to the Fragen record and
''' an Antwortmöglichkeiten record, with nullable number, date and time fields beside the text.
''' </summary>
Public Class Durchführungsantworten

#Region "Properties"

    Public Property DurchführungsAntwortUID As Guid

    ' FK
    Public Property DurchführungUID As Guid
    ' FK
    Public Property FrageUID As Guid


    ' FK
    Public Property AntwortUID As Guid

    Public Property AntwortText As String
    ' Zahlenantwort 
    Public Property AntwortZahl As Integer?
    Public Property AntwortTag As Date?
    Public Property AntwortZeit As TimeSpan?
    Public Property Bemerkung As String

    ''' <summary>
    ''' Nothing here means no capture time is stored for this answer.
    ''' </summary>
    Public Property ErfasstAm As DateTime?


    Public Property Status As Integer

#End Region


#Region "Navigation"


    Public Overridable Property FragebogenDurchführungen As FragebogenDurchführungen
    Public Overridable Property Fragen As Fragen
    Public Overridable Property Antwortmöglichkeiten As Antwortmöglichkeiten

#End Region
End Class
