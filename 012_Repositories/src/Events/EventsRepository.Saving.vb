' Applies the repository's pending event edits to an Entity Framework context and fills display
' fields of list events from group and state lookup tables. SaveChanges(DataComponentContext)
' unwraps the entities context and passes it to the Entities overload. That overload works through
' three pending lists in a fixed order: changed, then deleted, then new. Each step only modifies
' entities the context tracks or adds new ones, and none calls the context's own save, so
' committing is left to the code that owns the context. ClearChanges empties the same three lists.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Events
Imports System.Data.Entity

Namespace Events
	Partial Public Class EventsRepository
		Implements IEventsRepository, IDataComponent

		''' <summary>
		''' Loads all requested groups in one query into a dictionary keyed by GruppeUID, then
		''' copies name and sort id onto each event. Every event must carry a GroupUID that is in
		''' groupIds: a null GroupUID throws on .Value, and an id that no row matches throws
		''' KeyNotFoundException.
		''' </summary>
		Private Sub AddGroups(context As Entities, groupIds As IEnumerable(Of Guid), events As IEnumerable(Of ListEvent))
			Dim groups = (From x In context.GruppenSet
						  Where groupIds.Contains(x.GruppeUID)
						  Select x.GruppeUID, x.Bezeichnung, x.SortId).ToDictionary(Function(x) x.GruppeUID)
			For Each [event] In events
				Dim group = groups([event].GroupUID.Value)
				[event].GroupName = group.Bezeichnung
				[event].GroupSortId = group.SortId
			Next
		End Sub

		''' <summary>
		''' Works like AddGroups, but also follows the Symbole navigation so each event gets the
		''' state's small icon. An event with a null StateUID, or with a state that is not loaded,
		''' throws in the same way.
		''' </summary>
		Private Sub AddStates(context As Entities, stateIds As IEnumerable(Of Guid), events As IEnumerable(Of ListEvent))
			Dim states = (From x In context.StatuswerteSet
						  Where stateIds.Contains(x.StatusUID)
						  Select x.StatusUID, x.Bezeichnung, x.SortId, x.Symbole.SymbolKlein).ToDictionary(Function(x) x.StatusUID)
			For Each [event] In events
				Dim state = states([event].StateUID.Value)
				[event].StateIcon = state.SymbolKlein
				[event].StateName = state.Bezeichnung
				[event].StateSortId = state.SortId
			Next
		End Sub

		''' <summary>
		''' Discards pending edits only; entities already modified in a context by SaveChanges stay
		''' modified there.
		''' </summary>
		Public Sub ClearChanges() Implements IEventsRepository.ClearChanges, IRepository.ClearChanges
			_changedEvents.Clear()
			_deletedEvents.Clear()
			_newEvents.Clear()
		End Sub

		Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
			SaveChanges(context.EntitiesContext)
		End Sub

		''' <summary>
		''' Each list is processed only when it is non-empty, so an empty list never sends a query.
		''' New events are added last, so rows inserted in this pass are not touched by the update
		''' or cancel steps.
		''' </summary>
		Public Sub SaveChanges(context As Entities)
			If _changedEvents.Count > 0 Then
				SaveChangedEvents(context)
			End If
			If _deletedEvents.Count > 0 Then
				SaveDeletedEvents(context)
			End If
			If _newEvents.Count > 0 Then
				SaveNewEvents(context)
			End If
		End Sub

		Private Sub SaveChangedEvents(context As Entities)
			' The deferred id sequence is turned into an IN filter, so all affected rows load in
			' one round trip, keyed by EventUID.
			Dim changedEventIds = (From x In _changedEvents Select x.EventUID)
			Dim events = (From x In context.EventsSet
						  Where changedEventIds.Contains(x.EventUID)).ToDictionary(Function(x) x.EventUID)
			Dim dbEvent As Lorvator.DataModels.HumanResources.Events = Nothing
			For Each changedEvent In _changedEvents
				' An event with no matching row is skipped silently. EventUID itself is never
				' overwritten, because it is the lookup key.
				If events.TryGetValue(changedEvent.EventUID, dbEvent) Then
					dbEvent.Ansprechpartner1UID = changedEvent.ContactUID
					dbEvent.AnzahlKinder = changedEvent.AmountChildren
					dbEvent.AnzahlGästeBis = changedEvent.MaximumNumberOfPersons
					dbEvent.AnzahlPersonen = changedEvent.MinimumNumberOfPersons
					dbEvent.AnzeigenAb = changedEvent.VisibleInPortalFrom
					dbEvent.BetriebUID = changedEvent.BusinessId
					dbEvent.Bezeichnung = changedEvent.Name
					dbEvent.BudgetKosten = changedEvent.CostsBudget
					dbEvent.BudgetStunden = changedEvent.HoursBudget
					dbEvent.EndeDatum = changedEvent.EventEnd
					dbEvent.EndeNachbereitung = changedEvent.PreparationEnd
					dbEvent.EndeZeit = changedEvent.EventEndTime
					dbEvent.EventGruppeUID = changedEvent.GroupUID
					dbEvent.EventKategorieUID = changedEvent.CategoryUID
					dbEvent.Farbe = changedEvent.Color
					dbEvent.Id = changedEvent.Id
					dbEvent.IdPrefix = changedEvent.IdPrefix
					dbEvent.IdSuffix = changedEvent.IdSuffix
					dbEvent.InMitarbeiterPortalAnzeigen = changedEvent.VisibleInPortal
					dbEvent.IstVorlage = changedEvent.IsTemplate
					dbEvent.KundeUID = changedEvent.CustomerUID
					dbEvent.KundenadresseUID = changedEvent.CustomerAddressUID
					dbEvent.Kürzel = changedEvent.Shortname
					dbEvent.Mehrtägig = changedEvent.HasMultipleDays
					dbEvent.Notiz = changedEvent.Note
					dbEvent.ParentUID = changedEvent.ParentUID
					dbEvent.RootUID = changedEvent.RootUID
					dbEvent.Sichtbarkeitsberechtigung = changedEvent.Visibility
					dbEvent.StartDatum = changedEvent.EventStart
					dbEvent.StartVorbereitung = changedEvent.PreparationStart
					dbEvent.StartZeit = changedEvent.EventStartTime
					dbEvent.StatusUID = changedEvent.StateUID
					dbEvent.WunschDeadline = changedEvent.WishesUntil
				End If
			Next
		End Sub

		Private Sub SaveDeletedEvents(context As Entities)
			' Deletion is soft: matching rows get their Storniert flag set and stay in the table.
			' _deletedEvents holds ids rather than event objects.
			Dim deletedEvents = (From x In context.EventsSet Where _deletedEvents.Contains(x.EventUID)).ToList()
			For Each deletedEvent In deletedEvents
				deletedEvent.Storniert = True
			Next
		End Sub

		Private Sub SaveNewEvents(context As Entities)
			' Select is lazy, so the mapping runs when AddRange enumerates it. Unlike the update
			' path, EventUID is copied here, which keeps the caller's id on the new row.
			Dim dbEvents = _newEvents.Select(Function([event] As [Event]) New Lorvator.DataModels.HumanResources.Events() With {
					.Ansprechpartner1UID = [event].ContactUID,
					.AnzahlGästeBis = [event].MaximumNumberOfPersons,
					.AnzahlKinder = [event].AmountChildren,
					.AnzahlPersonen = [event].MinimumNumberOfPersons,
					.AnzeigenAb = [event].VisibleInPortalFrom,
					.BetriebUID = [event].BusinessId,
					.Bezeichnung = [event].Name,
					.BudgetKosten = [event].CostsBudget,
					.BudgetStunden = [event].HoursBudget,
					.EndeDatum = [event].EventEnd,
					.EndeNachbereitung = [event].PreparationEnd,
					.EndeZeit = [event].EventEndTime,
					.EventGruppeUID = [event].GroupUID,
					.EventKategorieUID = [event].CategoryUID,
					.EventUID = [event].EventUID,
					.Farbe = [event].Color,
					.Id = [event].Id,
					.IdPrefix = [event].IdPrefix,
					.IdSuffix = [event].IdSuffix,
					.InMitarbeiterPortalAnzeigen = [event].VisibleInPortal,
					.IstVorlage = [event].IsTemplate,
					.KundenadresseUID = [event].CustomerAddressUID,
					.KundeUID = [event].CustomerUID,
					.Kürzel = [event].Shortname,
					.Mehrtägig = [event].HasMultipleDays,
					.Notiz = [event].Note,
					.ParentUID = [event].ParentUID,
					.RootUID = [event].RootUID,
					.Sichtbarkeitsberechtigung = [event].Visibility,
					.StartDatum = [event].EventStart,
					.StartVorbereitung = [event].PreparationStart,
					.StartZeit = [event].EventStartTime,
					.StatusUID = [event].StateUID,
					.WunschDeadline = [event].WishesUntil}
			)
			context.EventsSet.AddRange(dbEvents)
		End Sub

		Public Sub SaveChanges() Implements IEventsRepository.SaveChanges, IRepository.SaveChanges

		End Sub

		Partial Private Class EventSearchQueries
		End Class
	End Class
End Namespace
