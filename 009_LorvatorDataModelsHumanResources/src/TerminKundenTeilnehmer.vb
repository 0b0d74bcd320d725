' Link record joining a Termine entry to an Ansprechpartner through the TerminUID and
' AnsprechpartnerUID keys, with SortId for ordering and integer status codes.
Imports HumanResourcesEnums
Public Class TerminKundenTeilnehmer
    Public Property TeilnehmerUID As Guid
    Public Property TerminUID As Guid
    Public Property AnsprechpartnerUID As Guid
    Public Property SortId As Integer
    Public Property Teilnahmestatus As Integer
    Public Property Funktion As String
    Public Property Typ As Integer

    Public Overridable Property Ansprechpartner As Ansprechpartner

    Public Overridable Property Termine As Termine

End Class
