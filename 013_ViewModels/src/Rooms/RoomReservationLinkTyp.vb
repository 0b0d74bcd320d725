' Lists what a room reservation can link to; Meeting is the only member.
Namespace Rooms
    Public Enum RoomReservationLinkTyp
        Meeting
    End Enum
End Namespace
