' Holds one reservation entry for display, filled from a RoomReservation in one of two ways. The
' shared Create factory builds a new instance and sets Typ to RoomReservation. Update copies the
' changing fields onto an existing instance and keeps its Id and Typ. Text joins Persons and
' CustomerName into a two-line label.
Imports Models.Rooms

Namespace ReservationBook

    ''' <summary>
    ''' Reservation 
    ''' </summary>
    Public Class Reservation
        Public Property Id() As Guid
        Public Property Typ() As ReservationTyp

        Public Property StartDate() As DateTime
        Public Property EndDate() As DateTime
        Public Property StateId() As System.Nullable(Of Guid)

        ''' <summary>
        ''' Color corresponding to the selected state.
        ''' </summary>
        Public Property StateColor() As Integer
        ''' <summary>
        ''' Color of the reservation.
        ''' </summary>
        Public Property Color() As Integer

        Public Property Titel() As String

        Public Property Persons() As Integer
        Public Property CustomerId() As Guid?
        Public Property CustomerName() As String
        Public Property RoomId As System.Nullable(Of Guid)

        ''' <summary>
        ''' Text which is displayed for the reservation.
        ''' </summary>
        Public ReadOnly Property Text As String
            Get
                ' The format puts a line break between the person count and the name, with a space
                ' on each side of it; for Persons 3 and CustomerName "A" the result is "(3 Pers)
                ' ", a newline, then " A".
                Return String.Format("({0} Pers) {1} {2}", Persons, Environment.NewLine, CustomerName)
            End Get
        End Property

        ''' <summary>
        ''' Copies ten data fields but never touches Id or Typ, so a refreshed entry keeps its
        ''' identity and kind. The argument must not be Nothing, since the first member access in
        ''' the With block would then throw a NullReferenceException.
        ''' </summary>
        Public Sub Update(roomReservation As RoomReservation)
            With roomReservation
                StartDate = .From
                EndDate = .Until
                StateId = .StateId
                StateColor = .StateColor
                Titel = .Title
                Color = .RoomColor
                RoomId = .RoomId
                CustomerId = .CustomerId
                CustomerName = .CustomerName
                Persons = .Persons
            End With

        End Sub

        Public Shared Function Create(roomReservation As RoomReservation) As Reservation
            ' Unlike Update, a Nothing input is accepted here and yields a Reservation with every
            ' property at its type default.
            If roomReservation Is Nothing Then
                Return New Reservation
            Else
                Return New Reservation With {.Color = roomReservation.RoomColor, .EndDate = roomReservation.Until,
                    .Id = roomReservation.Id, .StartDate = roomReservation.From, .StateColor = roomReservation.StateColor, .StateId = roomReservation.StateId,
                    .Titel = roomReservation.Title,
                    .Typ = ReservationTyp.RoomReservation, .RoomId = roomReservation.RoomId, .CustomerId = roomReservation.CustomerId, .CustomerName = roomReservation.CustomerName,
                    .Persons = roomReservation.Persons}
            End If

        End Function

    End Class

End Namespace
