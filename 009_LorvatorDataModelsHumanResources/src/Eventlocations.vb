' Assignment row joining one event to one location with a note, exposing both ends as navigations.
Imports System.Data.Entity

Public Class Eventlocations
    Public Property ZuweisungUID As Guid
    Public Property EventUID As Guid
    Public Property LocationUID As Guid
    Public Property Notiz As String
    Public Overridable Property Events As Events
    Public Overridable Property Locations As Locations
End Class
