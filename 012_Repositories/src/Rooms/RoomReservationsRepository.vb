' Keeps an in-memory unit of work for room reservations on top of an Entity Framework model: Add,
' Delete and MarkAsChanged only record entries in three tracking sets, and nothing reaches the
' database until SaveChanges(Entities) runs. Every read merges the database with those sets, so
' callers see their pending edits before they are saved. Reads open their own short-lived context
' from the factory, project rows into RoomReservation objects, and then fill meeting and event
' details with one batched query per kind. Writes instead use a context passed in by the caller,
' which stages the changes on it.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.ApplicationServices.Components
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums.Rooms
Imports Models.Rooms
Namespace Rooms
<RepositoryComponent>
Public Class RoomReservationsRepository
	Implements IRoomReservationsRepository, IDataComponent

	''' <summary>
	''' Used only by the read paths; each read creates and disposes its own context, while saving
	''' uses the context the caller hands in.
	''' </summary>
	Private ReadOnly _contextFactory As Func(Of Entities)

	''' <summary>
	''' Pending state: existing reservations with edited fields. An entry is never also in the new
	''' set, because Add removes it from here and MarkAsChanged ignores new ones.
	''' </summary>
	Private ReadOnly _changedReservations As New HashSet(Of RoomReservation)
	''' <summary>
	''' Ids of stored reservations to remove on save. Reads use these ids to hide matching database
	''' rows.
	''' </summary>
	Private ReadOnly _deletedReservations As New HashSet(Of Guid)
	''' <summary>
	''' Reservations created in memory that have no database row until they are saved.
	''' </summary>
	Private ReadOnly _newReservations As New HashSet(Of RoomReservation)


	''' <summary>
	''' The factory is required because every read depends on it, so a missing factory fails here
	''' and not at the first query.
	''' </summary>
	Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then
			Throw New ArgumentNullException("contextFactory")
		End If

		_contextFactory = contextFactory
	End Sub


	''' <summary>
	''' Moving the object out of the changed set means a save inserts it and does not also update a
	''' row with the same id.
	''' </summary>
	Public Sub Add(reservation As RoomReservation) Implements Models.Rooms.IRoomReservationsRepository.Add
		If (reservation Is Nothing) Then
			Return
		End If

		_changedReservations.Remove(reservation)
		_newReservations.Add(reservation)
	End Sub

	''' <summary>
	''' Deleting a reservation that was only added cancels the insert and records no database
	''' delete. Deleting an existing one records its id, and any pending update is dropped.
	''' </summary>
	Public Sub Delete(reservation As RoomReservation) Implements Models.Rooms.IRoomReservationsRepository.Delete
		If (reservation Is Nothing) OrElse _deletedReservations.Contains(reservation.Id) Then
			Return
		End If

		If _newReservations.Contains(reservation) Then
			_newReservations.Remove(reservation)
		Else
			_deletedReservations.Add(reservation.Id)
		End If

		_changedReservations.Remove(reservation)
	End Sub

	''' <summary>
	''' New reservations are already saved in full by the insert, and deleted ones are going away,
	''' so marking either of them has no effect.
	''' </summary>
	Public Sub MarkAsChanged(reservation As RoomReservation) Implements Models.Rooms.IRoomReservationsRepository.MarkAsChanged
		If (reservation Is Nothing) OrElse _newReservations.Contains(reservation) OrElse _deletedReservations.Contains(reservation.Id) Then
			Return
		End If

		_changedReservations.Add(reservation)
	End Sub


	''' <summary>
	''' Looks first in the new set, then the changed set, and only then queries the database. A
	''' deleted id returns Nothing even if the row still exists.
	''' </summary>
	Public Function GetReservation(id As Guid) As RoomReservation Implements Models.Rooms.IRoomReservationsRepository.GetReservation
		Dim reservation = _newReservations.FirstOrDefault(Function(x) (x.Id = id))
		If (reservation Is Nothing) Then
			reservation = _changedReservations.FirstOrDefault(Function(x) (x.Id = id))
		End If

		If (reservation Is Nothing) AndAlso Not _deletedReservations.Contains(id) Then
			reservation = Me.GetReservations(Function(x As Raumreservierungen) (x.ReservierungUID = id)).FirstOrDefault()
		End If

		Return reservation
	End Function


	''' <summary>
	''' Each list query follows the same merge: database rows matching the filter, minus the ids
	''' that are changed or deleted, plus the in-memory changed and new reservations that match the
	''' same test. A changed reservation that no longer fits the filter therefore drops out, and one
	''' edited to fit shows up.
	''' </summary>
	Public Function GetCustomerContactReservations(contactId As Guid) As IList(Of RoomReservation) Implements Models.Rooms.IRoomReservationsRepository.GetCustomerContactReservations
		' The id list is captured into the database expression and translated into the query's
		' SQL.
		Dim reservationIds = _changedReservations.Select(Function(x) x.Id).Union(_deletedReservations)

		Dim contactReservations = GetReservations(Function(x) (x.AnsprechpartnerUID.Value = contactId) AndAlso _
			Not reservationIds.Contains(x.ReservierungUID))
		Dim isContactReservation = Function(x As RoomReservation) x.ContactId.HasValue AndAlso (x.ContactId.Value = contactId)
		contactReservations.AddRange(_changedReservations.Where(isContactReservation))
		contactReservations.AddRange(_newReservations.Where(isContactReservation))

		Return contactReservations
	End Function


	Public Function GetEventReservations(eventId As Guid) As IList(Of RoomReservation) Implements Models.Rooms.IRoomReservationsRepository.GetEventReservations
		Dim changedReservationIds = _changedReservations.Select(Function(x) x.Id)
		Dim reservationIds = changedReservationIds.Union(_deletedReservations)


		Dim eventReservations = Me.GetReservations(Function(x) (x.EventUID IsNot Nothing) AndAlso (x.EventUID.Value = eventId) AndAlso _
			Not reservationIds.Contains(x.ReservierungUID))
		Dim isEventReservation = Function(x As RoomReservation) x.EventId.HasValue AndAlso (x.EventId.Value = eventId)
		eventReservations.AddRange(_changedReservations.Where(isEventReservation))
		eventReservations.AddRange(_newReservations.Where(isEventReservation))

		Return eventReservations
	End Function

	Public Function GetMeetingReservations(meetingId As Guid) As IList(Of RoomReservation) Implements Models.Rooms.IRoomReservationsRepository.GetMeetingReservations
		Dim changedReservationIds = _changedReservations.Select(Function(x) x.Id)
		Dim reservationIds = changedReservationIds.Union(_deletedReservations)

		Dim meetingReservations = Me.GetReservations(Function(x) (x.MeetingUID IsNot Nothing) AndAlso (x.MeetingUID.Value = meetingId) AndAlso _
			Not reservationIds.Contains(x.ReservierungUID))
		Dim isMeetingReservation = Function(x As RoomReservation) x.MeetingId.HasValue AndAlso (x.MeetingId.Value = meetingId)
		meetingReservations.AddRange(_changedReservations.Where(isMeetingReservation))
		meetingReservations.AddRange(_newReservations.Where(isMeetingReservation))

		Return meetingReservations
	End Function


	''' <summary>
	''' When no room is given, the method returns an empty array instead of a List.
	''' </summary>
	Public Function GetRoomReservations(roomIds As IEnumerable(Of Guid), from As Date, until As Date) As IList(Of RoomReservation) Implements Models.Rooms.IRoomReservationsRepository.GetRoomReservations
		If (roomIds Is Nothing) OrElse (roomIds.Count = 0) Then
			Return {}
		End If


		Dim reservationIds = _changedReservations.Select(Function(x) x.Id).Union(_deletedReservations)

		' The overlap test includes both ends. For a window of 09:00–10:00, a reservation from
		' 08:00 to 09:00 matches because Ende 09:00 >= from 09:00.
		Dim roomReservations = Me.GetReservations(Function(x) roomIds.Contains(x.RaumUID) AndAlso _
			Not reservationIds.Contains(x.ReservierungUID) AndAlso _
			(x.Ende >= from) AndAlso (x.Beginn <= until))
		Dim isRoomReservation = Function(x As RoomReservation) roomIds.Contains(x.RoomId) AndAlso _
			(x.Until >= from) AndAlso (x.From <= until)
		roomReservations.AddRange(_changedReservations.Where(isRoomReservation))
		roomReservations.AddRange(_newReservations.Where(isRoomReservation))

		Return roomReservations
	End Function


	''' <summary>
	''' Opens a context, reads and enriches the rows, and disposes the context before returning. The
	''' results are detached objects, so edits to them are saved only if they are marked through
	''' this repository.
	''' </summary>
	Private Function GetReservations(query As Expression(Of Func(Of Raumreservierungen, Boolean))) As List(Of RoomReservation)
		Using context = _contextFactory()
			' Called before any query runs on the new context.
			context.SetAsReadOnly()

			Dim reservations = Me.GetReservations(context, query)
			SetReservationData(context, reservations)

			Return reservations
		End Using
	End Function


	Private Function GetReservations(context As Entities, query As Expression(Of Func(Of Raumreservierungen, Boolean))) As List(Of RoomReservation)
		' The whole projection is translated to a single query. The status row is looked up per
		' reservation only to get its colour, and -1 stands for a reservation without a status.
		Return (From res In context.RaumreservierungenSet.Where(query) _
			Let state As Statuswerte = If(res.StatusUID.HasValue, context.StatuswerteSet.FirstOrDefault(Function(s) (s.StatusUID = res.StatusUID.Value)), Nothing) _
			Select res, state).Select(Function(x) New RoomReservation() With _
																{.ContactId = x.res.AnsprechpartnerUID, .ContactName = x.res.Ansprechpartner.Rufname, .CreatedAt = x.res.ErstelltAm, _
																.CreatorId = x.res.ErstellerUID, .CreatorName = x.res.ADR_Beschäftigungen1.ADR.Rufname, .CustomerAddressId = x.res.KundenbetriebUID, _
																.CustomerAddressName = x.res.Kundenbetriebe.Bezeichnung, .CustomerId = x.res.KundeUID, .CustomerName = x.res.Kunden.Bezeichnung, _
																.EditorId = x.res.BearbeiterUID, .EditorName = x.res.ADR_Beschäftigungen.ADR.Rufname, .EventId = x.res.EventUID, .From = x.res.Beginn, _
																 .Id = x.res.ReservierungUID, .MeetingId = x.res.MeetingUID, .Note = x.res.Notiz, .Persons = x.res.AnzahlPersonen, _
																 .PreparationFrom = x.res.VorbereitungAb, .PostProcessingUntil = x.res.NachbereitungBis, .Price = x.res.PreisJeIntervall, _
																 .PriceInterval = CType(x.res.Preisintervall, PriceIntervals), .RoomId = x.res.RaumUID, .RoomName = x.res.Räume.Bezeichnung, .RoomColor = x.res.Räume.Farbe, _
																 .StateId = x.res.StatusUID, .StateColor = If(x.state Is Nothing, -1, x.state.Farbe), .TimeIntervals = x.res.AnzahlZeitintervalle, _
																 .Title = x.res.Titel, .TypeId = x.res.TypUID, .Until = x.res.Ende}).ToList()
	End Function


	''' <summary>
	''' Collects the distinct meeting and event ids so that each kind is resolved with one query,
	''' instead of one query per reservation.
	''' </summary>
	Private Sub SetReservationData(context As Entities, reservations As IEnumerable(Of RoomReservation))
		Dim meetingIds As New HashSet(Of Guid)()
		Dim eventIds As New HashSet(Of Guid)()

		Dim meetingReservations As New HashSet(Of RoomReservation)()
		Dim eventReservations As New HashSet(Of RoomReservation)()

		For Each reservation In reservations
			If reservation.MeetingId.HasValue Then
				meetingIds.Add(reservation.MeetingId.Value)
				meetingReservations.Add(reservation)
			End If

			If reservation.EventId.HasValue Then
				eventIds.Add(reservation.EventId.Value)
				eventReservations.Add(reservation)
			End If
		Next

		Me.SetMeetingData(context, meetingIds.Distinct(), meetingReservations)
		Me.SetEventData(context, eventIds.Distinct(), eventReservations)
	End Sub

	''' <summary>
	''' Assumes every referenced meeting id exists. A missing key makes the dictionary indexer
	''' throw.
	''' </summary>
	Private Sub SetMeetingData(context As Entities, meetingIds As IEnumerable(Of Guid), reservations As IEnumerable(Of RoomReservation))
		Dim meetings = (From meeting In context.TermineSet.Where(Function(x) meetingIds.Contains(x.TerminUID)) _
			Select meeting.TerminUID, meeting.Titel, meeting.Von, meeting.Bis).ToDictionary(Function(x) x.TerminUID, Function(x) x)

		For Each reservation In reservations
			Dim meeting = meetings.Item(reservation.MeetingId.Value)
			reservation.MeetingName = meeting.Titel
			reservation.MeetingFrom = meeting.Von
			reservation.MeetingUntil = meeting.Bis
		Next
	End Sub

	''' <summary>
	''' Widens each event span to include its preparation and post-processing times. The result is
	''' stored as EventFrom and EventUntil.
	''' </summary>
	Private Sub SetEventData(context As Entities, eventIds As IEnumerable(Of Guid), reservations As IEnumerable(Of RoomReservation))
		Dim value = (From ev In context.EventsSet.Where(Function(x) eventIds.Contains(x.EventUID)) _
				   Select ev.EventUID, ev.Bezeichnung, ev.StartDatum, ev.StartZeit, ev.StartVorbereitung, ev.EndeDatum, ev.EndeZeit, ev.EndeNachbereitung)
		Dim events = value.ToDictionary(Function(x) x.EventUID, Function(x) x)

		For Each reservation In reservations
			Dim ev = events.Item(reservation.EventId.Value)

			' A missing start or end time adds zero, so the value falls at midnight of that date.
			Dim from = ev.StartDatum.Add(ev.StartZeit.GetValueOrDefault())
			Dim until = ev.EndeDatum.Add(ev.EndeZeit.GetValueOrDefault())

			' Takes whichever is earlier. For a start at 09:00 with preparation from 08:00,
			' EventFrom is 08:00. With preparation at 10:00, it stays 09:00.
			Dim preparationFrom = If(ev.StartVorbereitung.HasValue, {ev.StartVorbereitung.Value, from}.Min(), from)
			Dim postProcessingUntil = If(ev.EndeNachbereitung.HasValue, {ev.EndeNachbereitung.Value, until}.Max(), until)

			reservation.EventName = ev.Bezeichnung
			reservation.EventFrom = preparationFrom
			reservation.EventUntil = postProcessingUntil
		Next
	End Sub


	''' <summary>
	''' Drops every pending add, change and delete without touching the database.
	''' </summary>
	Public Sub ClearChanges() Implements Models.Rooms.IRoomReservationsRepository.ClearChanges, Models.IRepository.ClearChanges
		_changedReservations.Clear()
		_deletedReservations.Clear()
		_newReservations.Clear()
	End Sub


	Public Overloads Sub SaveChanges() Implements Models.IRepository.SaveChanges
		'/* NOP */
	End Sub

	''' <summary>
	''' This is the entry point used by the data-component framework. It writes into the shared
	''' entities context that the caller owns and commits.
	''' </summary>
	Public Overloads Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
		SaveChanges(context.EntitiesContext)
	End Sub

	''' <summary>
	''' Only stages work on the given context and does not commit it. The tracking sets are left as
	''' they are, and ClearChanges empties them.
	''' </summary>
	Public Overloads Sub SaveChanges(context As Entities)
		If _changedReservations.Count > 0 Then
			Me.SaveChangedReservations(context)
		End If

		If _deletedReservations.Count > 0 Then
			Me.SaveDeletedReservations(context)
		End If

		If _newReservations.Count > 0 Then
			Me.SaveNewReservations(context)
		End If
	End Sub

	''' <summary>
	''' Loads every changed row with one query. An id that has no row in the database is skipped
	''' silently.
	''' </summary>
	Private Sub SaveChangedReservations(context As Entities)
		Dim reservationIds = _changedReservations.Select(Function(x) x.Id)
		Dim dbReservations = context.RaumreservierungenSet.Where(Function(x) reservationIds.Contains(x.ReservierungUID)).ToDictionary(Function(x) x.ReservierungUID, Function(x) x)

		Dim dbReservation As Raumreservierungen = Nothing
		For Each res In _changedReservations
			If dbReservations.TryGetValue(res.Id, dbReservation) Then

				UpdateReservation(dbReservation, res)
			End If
		Next
	End Sub

	''' <summary>
	''' Copies the editable fields only. The creator and creation time of the stored row are left
	''' untouched.
	''' </summary>
	Private Shared Sub UpdateReservation(dbReservation As Raumreservierungen, res As RoomReservation)
		dbReservation.AnsprechpartnerUID = res.ContactId
		dbReservation.AnzahlPersonen = res.Persons
		dbReservation.AnzahlZeitintervalle = res.TimeIntervals
		dbReservation.BearbeiterUID = res.EditorId
		dbReservation.Beginn = res.From
		dbReservation.Ende = res.Until
		dbReservation.EventUID = res.EventId
		dbReservation.KundenbetriebUID = res.CustomerAddressId
		dbReservation.KundeUID = res.CustomerId
		dbReservation.MeetingUID = res.MeetingId
		dbReservation.NachbereitungBis = res.PostProcessingUntil
		dbReservation.Notiz = res.Note
		dbReservation.Preisintervall = res.PriceInterval
		dbReservation.PreisJeIntervall = res.Price
		dbReservation.RaumUID = res.RoomId
		dbReservation.StatusUID = res.StateId
		dbReservation.Titel = res.Title
		dbReservation.TypUID = res.TypeId
		dbReservation.VorbereitungAb = res.PreparationFrom
	End Sub

	''' <summary>
	''' Rows are loaded first because RemoveRange needs tracked entities. Ids with no row are
	''' ignored.
	''' </summary>
	Private Sub SaveDeletedReservations(context As Entities)
		Dim dbReservations = context.RaumreservierungenSet.Where(Function(x) _deletedReservations.Contains(x.ReservierungUID)).ToList()

		context.RaumreservierungenSet.RemoveRange(dbReservations)
	End Sub

	''' <summary>
	''' The in-memory Id becomes the row's key, so the row keeps the id the caller already uses.
	''' AddRange enumerates the projection once.
	''' </summary>
	Private Sub SaveNewReservations(context As Entities)
		Dim dbReservations = _newReservations.Select(Function(res) New Raumreservierungen() With _
													 {.AnsprechpartnerUID = res.ContactId, .AnzahlPersonen = res.Persons, .AnzahlZeitintervalle = res.TimeIntervals, _
													 .BearbeiterUID = res.EditorId, .Beginn = res.From, .Ende = res.Until, .ErstellerUID = res.CreatorId, _
													 .ErstelltAm = res.CreatedAt, .EventUID = res.EventId, .KundenbetriebUID = res.CustomerAddressId, _
													 .KundeUID = res.CustomerId, .MeetingUID = res.MeetingId, .NachbereitungBis = res.PostProcessingUntil, _
													 .Notiz = res.Note, .Preisintervall = res.PriceInterval, .PreisJeIntervall = res.Price, .RaumUID = res.RoomId, _
													 .ReservierungUID = res.Id, .StatusUID = res.StateId, .Titel = res.Title, .TypUID = res.TypeId, _
													 .VorbereitungAb = res.PreparationFrom})

		context.RaumreservierungenSet.AddRange(dbReservations)
	End Sub

End Class
End Namespace
