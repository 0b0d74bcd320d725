' Holds optional values named like RoomReservation's, as public fields where Nothing marks a value
' not given.
Namespace Rooms
Public Class RoomReservationPresets
    Public Id As Guid?

    Public ContactId As Guid?
    Public CustomerId As Guid?

    Public EventId As Guid?
    Public From As Date?
    Public MeetingId As Guid?
    Public Title As String
    Public Until As Date?

End Class
End Namespace
