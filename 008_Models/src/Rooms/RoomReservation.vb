' Holds one room booking as a flat record: its time span with optional preparation and
' post-processing bounds, persons, price and price interval, state, and the ids and display names
' of the creator, editor, contact, customer, customer address, event, meeting and room it refers
' to. CopyFrom overwrites all 36 properties with those of another instance. UpdateFromReservation
' refreshes just the time span, state and title from a ReservationBook.Reservation and leaves
' every other property as it was.
Imports HumanResourcesEnums.Rooms
Namespace Rooms
Public Class RoomReservation

    Public Property Id As Guid
    Public Property CreatedAt As Date
    Public Property From As Date
    Public Property Note As String
    Public Property Persons As Integer
    ''' <summary>
    ''' Both bounds are optional; CopyFrom carries them over, but UpdateFromReservation leaves them
    ''' unchanged even when From or Until move.
    ''' </summary>
    Public Property PostProcessingUntil As Date?
    Public Property PreparationFrom As Date?
    Public Property Price As Single
    Public Property PriceInterval As PriceIntervals
    ''' <summary>
    ''' StateId can be Nothing while StateColor, an Integer, cannot, so a booking with no state
    ''' still holds a colour value, zero unless set.
    ''' </summary>
    Public Property StateId As Guid?
    Public Property StateColor As Integer
    Public Property TimeIntervals As Integer
    Public Property Title As String
    Public Property TypeId As Guid?
    Public Property Until As Date

    Public Property CreatorId As Guid
    Public Property CreatorName As String

    Public Property ContactId As Guid?
    Public Property ContactName As String

    Public Property CustomerId As Guid?
    Public Property CustomerName As String

    Public Property CustomerAddressId As Guid?
    Public Property CustomerAddressName As String

    Public Property EditorId As Guid
    Public Property EditorName As String

    Public Property EventId As Guid?
    Public Property EventName As String
    Public Property EventFrom As Date?
    Public Property EventUntil As Date?


    Public Property MeetingId As Guid?
    Public Property MeetingName As String
    Public Property MeetingFrom As Date?
    Public Property MeetingUntil As Date?

    Public Property RoomId As Guid
    Public Property RoomName As String
    Public Property RoomColor As Integer

    ''' <summary>
    ''' Copies every property, Id included, into this same instance, so code already holding a
    ''' reference to it sees the new values. other must not be Nothing, since the first read would
    ''' throw NullReferenceException.
    ''' </summary>
    Public Sub CopyFrom(other As RoomReservation)
        Me.ContactId = other.ContactId
        Me.ContactName = other.ContactName
        Me.CreatedAt = other.CreatedAt
        Me.CreatorId = other.CreatorId
        Me.CreatorName = other.CreatorName
        Me.CustomerAddressId = other.CustomerAddressId
        Me.CustomerAddressName = other.CustomerAddressName
        Me.CustomerId = other.CustomerId
        Me.CustomerName = other.CustomerName
        Me.EditorId = other.EditorId
        Me.EditorName = other.EditorName
        Me.EventId = other.EventId
        Me.EventName = other.EventName
        Me.EventFrom = other.EventFrom
        Me.EventUntil = other.EventUntil
        Me.From = other.From
        Me.Id = other.Id
        Me.MeetingId = other.MeetingId
        Me.MeetingName = other.MeetingName
        Me.MeetingFrom = other.MeetingFrom
        Me.MeetingUntil = other.MeetingUntil
        Me.Note = other.Note
        Me.Persons = other.Persons
        Me.PreparationFrom = other.PreparationFrom
        Me.PostProcessingUntil = other.PostProcessingUntil
        Me.Price = other.Price
        Me.PriceInterval = other.PriceInterval
        Me.RoomId = other.RoomId
        Me.RoomName = other.RoomName
        Me.RoomColor = other.RoomColor
        Me.StateId = other.StateId
        Me.StateColor = other.StateColor
        Me.TimeIntervals = other.TimeIntervals
        Me.Title = other.Title
        Me.TypeId = other.TypeId
        Me.Until = other.Until
    End Sub

    ''' <summary>
    ''' Takes over only start, end, state id, state colour and title, the last read from Titel.
    ''' Persons, price, room, preparation and post-processing bounds keep their current values, and
    ''' reservation must not be Nothing.
    ''' </summary>
    Public Sub UpdateFromReservation(reservation As ReservationBook.Reservation)
        With reservation
            From = .StartDate
            Until = .EndDate
            StateId = .StateId
            StateColor = .StateColor
            Title = .Titel
        End With
    End Sub

End Class
End Namespace
