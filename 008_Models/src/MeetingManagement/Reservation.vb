' Links a named reservation to a resource, along with the number of objects it reserves.
Namespace MeetingManagement
Public Class Reservation

    Public Property ReservationUID As Guid
    Public Property ResourceUID As Guid
    Public Property Name As String
    Public Property ReservedObjects As Integer

End Class
End Namespace
