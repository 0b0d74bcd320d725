' Looks up display names for the customer, contact, event and meeting that a room reservation
' preset points to. Each call opens a fresh context from the factory, runs up to four
' single-column queries on it and disposes it. Instances therefore hold no state beyond the
' factory.
Imports Lorvator.DataModels.HumanResources
Imports Models.Rooms
Imports ViewModels.Rooms.Commands

Namespace Rooms
Public Class ResolveReservationLinkNamesCommand
    Implements IResolveReservationLinkNamesCommand

    Private _contextFactory As Func(Of Entities)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub
    Public Function GetLinkNames(presets As RoomReservationPresets) As ReservationLinkNames Implements IResolveReservationLinkNamesCommand.GetLinkNames
        ' A null preset gives Nothing, not an object with empty names.
        If presets Is Nothing Then Return Nothing
        Using db = _contextFactory.Invoke
            db.SetAsReadOnly
            ' Opening the connection explicitly keeps it open across the lookups below, because
            ' Entity Framework otherwise opens and closes it around each query.
            db.Database.Connection.Open()

            ' Each lookup runs only when its id is set, and FirstOrDefault yields Nothing when no
            ' row matches, so every name can be Nothing on its own; with only CustomerId set, one
            ' query runs and the other three names stay Nothing.
            Dim customer = If(presets.CustomerId.HasValue,
                              db.KundenSet _
                                  .Where(Function(x) x.KundeUID = presets.CustomerId.Value) _
                                  .Select(Function(x) x.Bezeichnung) _
                                  .FirstOrDefault,
                              Nothing)

            Dim contact = If(presets.ContactId.HasValue,
                             db.AnsprechpartnerSet _
                                 .Where(Function(x) x.AnsprechpartnerUID = presets.ContactId.Value) _
                                 .Select(Function(x) x.Rufname) _
                                 .FirstOrDefault,
                             Nothing)

            Dim eventName = If(presets.EventId.HasValue,
                               db.EventsSet _
                                   .Where(Function(x) x.EventUID = presets.EventId.Value) _
                                   .Select(Function(x) x.Bezeichnung) _
                                   .FirstOrDefault,
                               Nothing)

            Dim meeting = If(presets.MeetingId.HasValue,
                             db.TermineSet _
                                 .Where(Function(x) x.TerminUID = presets.MeetingId.Value) _
                                 .Select(Function(x) x.Titel) _
                                 .FirstOrDefault,
                             Nothing)

            Return New ReservationLinkNames With {
                .CustomerName = customer,
                .ContactName = contact,
                .EventName = eventName,
                .MeetingName = meeting
            }
        End Using
    End Function
End Class
End Namespace
