' Links one event to one location, with a note, the location's name, sort position and address.
' Coordinates are optional and may be absent.
Namespace Events
Public Class LocationAssignment

    Public Property AssignmentId As Guid
    Public Property EventId As Guid
    Public Property Note As String
    Public Property LocationId As Guid
    Public Property LocationName As String
    Public Property LocationSortId As Integer
    Public Property City As String
    Public Property Latitude As Double?
    Public Property Longitude As Double?
    Public Property PostCode As String
    Public Property Street As String

End Class
End Namespace
