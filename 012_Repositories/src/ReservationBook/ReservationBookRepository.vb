Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models.ReservationBook
Imports Lorvator.DataModels.HumanResources

Namespace ReservationBook

	''' <summary>
	''' Provides access to reservations and related entities by using <see cref="Entities"/> as <see cref="DbContext"/>.
	''' </summary>
	Public Class ReservationBookRepository
		Implements IReservationBookRepository

#Region "Fields"

		Private _contextFactory As Func(Of Entities)

#End Region 'Fields


#Region "Constructor"

		''' <summary>
		''' Initializes an instance of <see cref="ReservationBookRepository"/>, requires a <see cref="Func(Of Entities)"/> which
		''' creates a <see cref="Entities"/>.
		''' </summary>
		Public Sub New(ByVal ContextFactory As Func(Of Entities))
			If ContextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(ContextFactory))
			End If

			_contextFactory = ContextFactory
		End Sub

#End Region 'Constructor


#Region "IRepository Implementation"

		''' <summary>
		''' Loads a <see cref="Reservation"/> collection.
		''' </summary>
		''' <param name="startDate">The start date of a period used to find matching reservations.</param>
		''' <param name="endDate">The end date of a period used to find matching reservations.</param>
		''' <returns>Returns a collection of <see cref="Reservation"/> items.</returns>
		Public Function GetReservations(ByVal startDate As Date, ByVal endDate As Date) As IList(Of Reservation) Implements IReservationBookRepository.GetReservations
			' The Using disposes this context on return, so the result has to be fully loaded
			' before that happens.
			Using context As Entities = _contextFactory.Invoke
				context.SetAsReadOnly()
				context.Database.Connection.Open()

				' Both ends are inclusive, and a reservation must lie wholly inside the period.
				' For the period 1 to 31, a reservation from 30 to 2 of the next month is not
				' returned.
				Return GetReservations(context, Function(s) s.StartDate >= startDate AndAlso s.EndDate <= endDate)
			End Using
		End Function


		Private Function GetReservations(ByVal context As Entities, ByVal query As Expression(Of Func(Of Reservation, Boolean))) As IList(Of Reservation)
			' Only deletions of room reservations are passed along.
			Dim reservationIds As IEnumerable(Of Guid) = _deletedReservations _
				.Where(Function(s) s.Typ = ReservationTyp.RoomReservation) _
				.Select(Function(s) s.Id)

			' ToList runs the query while the context is still open.
			Return GetRoomReservations(context, reservationIds).Where(query).ToList
		End Function


		''' <summary>
		''' The room reservations as <see cref="Reservation"/> items, less the given ids; the query
		''' runs when the caller enumerates it.
		''' </summary>
		Private Function GetRoomReservations(ByVal context As Entities, ByVal excludedIds As IEnumerable(Of Guid)) As IQueryable(Of Reservation)
			Return context.RaumreservierungenSet _
				.Where(Function(s) Not excludedIds.Contains(s.ReservierungUID)) _
				.Select(Function(s) New Reservation With {
					.Id = s.ReservierungUID, .Typ = ReservationTyp.RoomReservation, .StartDate = s.Beginn, .EndDate = s.Ende,
					.StateId = s.StatusUID, .StateColor = If(s.Statuswerte Is Nothing, 0, s.Statuswerte.Farbe), .Color = s.Räume.Farbe,
					.Titel = s.Titel, .Persons = s.AnzahlPersonen, .CustomerId = s.KundeUID,
					.CustomerName = If(s.Kunden Is Nothing, Nothing, s.Kunden.Bezeichnung), .RoomId = s.RaumUID})
		End Function

#End Region 'IRepository Implementation


#Region "Fields"

		''' <summary>
		''' Unlike RepositoryBase, this repository tracks no added items, only changes and
		''' deletions.
		''' </summary>
		Private _changedReservations As New HashSet(Of Reservation)

		Private _deletedReservations As New HashSet(Of Reservation)

#End Region 'Fields


#Region "Methods"

		''' <summary>
		''' Deletes a <see cref="Reservation"/>.
		''' </summary>
		''' <param name="reservation">The <see cref="Reservation"/> to delete.</param>
		Public Overloads Sub Delete(ByVal reservation As Reservation) Implements IReservationBookRepository.Delete
			' Deleting the same reservation twice is ignored. Deleting does not remove the
			' reservation from the changed set.
			If reservation Is Nothing OrElse _deletedReservations.Contains(reservation) Then Return

			_deletedReservations.Add(reservation)
		End Sub


		''' <summary>
		''' Updates a <see cref="Reservation"/>.
		''' </summary>
		''' <param name="reservation">A item to update.</param>
		Public Overloads Sub MarkAsChanged(ByVal reservation As Reservation) Implements IReservationBookRepository.MarkAsChanged
			If reservation Is Nothing OrElse _changedReservations.Contains(reservation) Then Return

			_changedReservations.Add(reservation)
		End Sub


		''' <summary>
		''' Resets changes also adding and deleting related changes.
		''' </summary>
		Public Overloads Sub ClearChanges() Implements IReservationBookRepository.ClearChanges
			_deletedReservations.Clear()
			_changedReservations.Clear()
		End Sub


		''' <summary>
		''' Saves changes also adding and deleting related changes.
		''' </summary>
		Public Overloads Sub SaveChanges() Implements IReservationBookRepository.SaveChanges
			' Both kinds of change are committed together by one SaveChanges. Tracking is cleared
			' only after the commit succeeds.
			Using context As Entities = _contextFactory.Invoke
				context.Database.Connection.Open()

				SaveChanges(context)

				context.SaveChanges

				ClearChanges()
			End Using
		End Sub


		''' <summary>
		''' Saves changes also adding and deleting related changes.
		''' </summary>
		Public Overloads Sub SaveChanges(ByVal context As Entities)
			' Deletions are staged before changes, and both are staged in the same context.
			If _deletedReservations.Count > 0 Then
				SaveDeletedReservations(context)
			End If

			If _changedReservations.Count > 0 Then
				SaveChangedReservations(context)
			End If
		End Sub


		Private Sub SaveDeletedReservations(ByVal context As Entities)
			' Only room reservations map to room rows. Reservations of other types are left out of
			' the delete.
			Dim ids As IEnumerable(Of Guid) = _deletedReservations _
				.Where(Function(s) s.Typ = ReservationTyp.RoomReservation) _
				.Select(Function(s) s.Id)

			' The matching rows are loaded and marked for removal here. They are deleted when the
			' context is saved.
			context.RaumreservierungenSet.RemoveRange(
				context.RaumreservierungenSet.Where(Function(s) ids.Contains(s.ReservierungUID)))
		End Sub


		Private Sub SaveChangedReservations(ByVal context As Entities)
			Dim ids As IEnumerable(Of Guid) = _changedReservations _
				.Where(Function(s) s.Typ = ReservationTyp.RoomReservation) _
				.Select(Function(s) s.Id)

			' ToDictionary throws if two rows share a ReservierungUID, so that value must be
			' unique among the matching rows.
			Dim changedEntries As Dictionary(Of Guid, Raumreservierungen) = context.RaumreservierungenSet _
				.Where(Function(s) ids.Contains(s.ReservierungUID)) _
				.ToDictionary(Function(k) k.ReservierungUID, Function(v) v)

			Dim entry As Raumreservierungen = Nothing
			For Each reservation As Reservation In _changedReservations
				' Reservations of other types, or with no matching row, are skipped without an
				' error.
				If changedEntries.TryGetValue(reservation.Id, entry) Then
					With entry
						.Beginn = reservation.StartDate
						.Ende = reservation.EndDate
						.StatusUID = reservation.StateId
						.Titel = reservation.Titel
						' A missing RoomId keeps the stored room instead of clearing it.
						If reservation.RoomId.HasValue Then
							.RaumUID = reservation.RoomId.Value
						End If
					End With
				End If
			Next
		End Sub

#End Region 'Methods

	End Class

End Namespace
