''' <summary>
''' Attaches an ADR_Beschäftigungen record to a Kundenprojekte entry through BeschäftigungUID and
''' ProjektUID; unlike Kundenprojektpartner, its Funktion is an Integer rather than a String.
''' </summary>
Public Class Kundenprojektteilnehmer
    Public Property ProjektbearbeiterUID As Guid
    Public Property ProjektUID As Guid
    Public Property BeschäftigungUID As Guid
    Public Property SortId As Integer
    Public Property Funktion As Integer


    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Kundenprojekte As Kundenprojekte

End Class
