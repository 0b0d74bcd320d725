' Reads a meeting's resource reservations that are not cancelled, opening a new context from the
' injected factory for each query and turning the rows into Reservation models.
Imports Lorvator.HumanResources
Imports Lorvator.DataModels
Imports Models.MeetingManagement
Imports Lorvator.DataModels.HumanResources

Namespace MeetingManagement
    <RepositoryComponent>
    Public Class MeetingReservationsRepository
        Implements IMeetingReservationsRepository

        Private _contextFactory As Func(Of Entities)

        Public Sub New(ContextFactory As Func(Of Entities))
            ' A missing factory is rejected here, so the query never has to check it.
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
            _contextFactory = ContextFactory
        End Sub

        ''' <summary>
        ''' The resources reserved for the meeting, through the reservations that name it as their appointment.
        ''' </summary>
        Public Function GetReservations(MeetingId As Guid) As IEnumerable(Of Reservation) Implements IMeetingReservationsRepository.GetReservations
            ' The context is disposed at the end of the call, and ToList runs the query before
            ' that, so callers get a finished list.
            Using context = _contextFactory()
                ' Rows whose Reservierungen.Storniert flag is set are skipped.
                Return context.ReservierteRessourcenSet.Where(Function(x) x.Reservierungen.TerminUID = MeetingId AndAlso Not x.Reservierungen.Storniert).
                    Select(Function(x) New Reservation With {.ReservationUID = x.ReservierungUID, .ResourceUID = x.RessourceUID, .Name = x.Ressourcen.Bezeichnung, .ReservedObjects = x.Anzahl}).ToList()
            End Using
        End Function
    End Class
End Namespace
