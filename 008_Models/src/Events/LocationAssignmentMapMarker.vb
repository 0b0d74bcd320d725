' Describes a point to show on a map for a location. The event and type links are optional, and so
' are the coordinates. TypeIcon holds raw image bytes.
Namespace Events
Public Class LocationAssignmentMapMarker

    Public Property Id As Guid
    Public Property LocationId As Guid
    Public Property EventId As Guid?

    Public Property Latitude As Double?
    Public Property Longitude As Double?

    Public Property Name As String
    Public Property Note As String
    Public Property TypeId As Guid?
    Public Property TypeIcon As Byte()

End Class
End Namespace
