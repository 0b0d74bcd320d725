' Keeps pending inserts, edits and deletions of default working time exception records in memory
' and writes them to the database in one batch. Add, MarkAsChanged and Delete only record items in
' three sets. SaveChanges opens a context, applies the changed items to loaded rows, queues
' key-only rows for deletion, queues new rows for insert, commits and then empties the sets. The
' read methods lay the pending sets over stored rows that are projected into the model type, so
' callers see their own unsaved edits and deletions before any save.
Option Strict On

Imports System.Data.Entity
Imports System.Linq.Expressions

Imports Models
Imports Models.EmployeesAdministration.Employment

Imports Lorvator.DataModels.HumanResources

Namespace EmployeesAdministration.Employment

	''' <summary>
	''' Tracks changes without holding a context; every save or read builds its own context from the
	''' factory and disposes it in a Using block.
	''' </summary>
	Public Class DefaultWorkingTimeExceptionRepository
		Implements IDefaultWorkingTimeExceptionRepository

		''' <summary>
		''' Called once per save and once per read, so no context outlives the method that made it.
		''' </summary>
		Private _contextFactory As Func(Of Entities)
		''' <summary>
		''' _changed and _added compare items with the model type's own equality, while _deleted
		''' needs only the key, so it stores UIDs.
		''' </summary>
		Private _changed As New HashSet(Of DefaultWorkingTimeException)
		Private _deleted As New HashSet(Of Guid)
		Private _added As New HashSet(Of DefaultWorkingTimeException)


		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If

			_contextFactory = contextFactory
		End Sub


		''' <summary>
		''' Adds an item.
		''' </summary>
		Public Sub Add(defaultWorkingTimeException As DefaultWorkingTimeException) Implements IDefaultWorkingTimeExceptionRepository.Add
			' Nothing is ignored, and adding the same object twice leaves one entry.
			If defaultWorkingTimeException IsNot Nothing AndAlso Not _added.Contains(defaultWorkingTimeException) Then
				_added.Add(defaultWorkingTimeException)
			End If
		End Sub

		''' <summary>
		''' Marks an item as deleted.
		''' </summary>
		Public Sub Delete(defaultWorkingTimeException As DefaultWorkingTimeException) Implements IDefaultWorkingTimeExceptionRepository.Delete
			If defaultWorkingTimeException IsNot Nothing Then
				' An item added and deleted before any save never reached the database, so it is
				' dropped from _added rather than queued as a delete of a row that does not exist.
				If _added.Contains(defaultWorkingTimeException) Then
					_added.Remove(defaultWorkingTimeException)
				Else
					_deleted.Add(defaultWorkingTimeException.DefaultWorkingTimeExceptionUID)
				End If
				' Removing the item from _changed keeps the save from updating a row it also
				' deletes.
				_changed.Remove(defaultWorkingTimeException)
			End If
		End Sub

		''' <summary>
		''' Marks an item as changed.
		''' </summary>
		Public Sub MarkAsChanged(defaultWorkingTimeException As DefaultWorkingTimeException) Implements IDefaultWorkingTimeExceptionRepository.MarkAsChanged
			' This does not check _added, so an item can be in both sets; at save its row is not
			' found among stored rows, the update skips it, and the insert still writes its
			' current values.
			If defaultWorkingTimeException IsNot Nothing AndAlso Not _changed.Contains(defaultWorkingTimeException) Then
				_changed.Add(defaultWorkingTimeException)
			End If
		End Sub

		''' <summary>
		''' Clears all changes.
		''' </summary>
		Public Sub ClearChanges() Implements IDefaultWorkingTimeExceptionRepository.ClearChanges
			' Called after a successful commit, and also usable to throw away all pending work.
			_added.Clear()
			_changed.Clear()
			_deleted.Clear()
		End Sub


		''' <summary>
		''' Saves all changes to the database.
		''' </summary>
		Public Sub SaveChanges() Implements IDefaultWorkingTimeExceptionRepository.SaveChanges
			' Opening the connection by hand keeps it open for the whole context lifetime,
			' covering both the lookup query for changed rows and the final commit.
			Using context = _contextFactory()
				context.Database.Connection.Open()

				SaveChanges(context)

				' Sends the queued updates, deletes and inserts together.
				context.SaveChanges()

				' The sets are cleared only after the commit returns; if it throws, the pending
				' work stays so a later SaveChanges sends it again.
				ClearChanges()
			End Using
		End Sub

		''' <summary>
		''' Saves all changes to the database.
		''' </summary>
		Public Sub SaveChanges(context As Entities)

			' Order is updates, deletions, inserts; the Count checks avoid the lookup query when
			' nothing is pending.
			If _changed.Count > 0 Then
				SaveChangedDefaultWorkingTimeExceptions(context)
			End If

			If _deleted.Count > 0 Then
				SaveDeletedDefaultWorkingTimeExceptions(context)
			End If

			If _added.Count > 0 Then
				SaveNewDefaultWorkingTimeExceptions(context)
			End If

		End Sub


		Private Sub SaveChangedDefaultWorkingTimeExceptions(context As Entities)

			' Deferred over the in-memory set; inside the query below the Contains becomes one IN
			' list, so three changed items cost one round trip for three rows.
			Dim changedUIDs = From t In _changed Select t.DefaultWorkingTimeExceptionUID

			Dim existingItems = (From x In context.ADR_SollzeitenAusnahmenSet
								 Where changedUIDs.Contains(x.SollzeitenAusnahmeUID)) _
									.ToDictionary(Function(x) x.SollzeitenAusnahmeUID, Function(x) x)

			Dim entity As ADR_SollzeitenAusnahmen = Nothing
			For Each defaultWorkingTimeException In _changed
				' A changed item with no stored row, for example one still waiting in _added, is
				' skipped without error.
				If existingItems.TryGetValue(defaultWorkingTimeException.DefaultWorkingTimeExceptionUID, entity) Then

					entity.BeschäftigungUID = defaultWorkingTimeException.EmploymentUID
					entity.ArbeitsplatzUID = defaultWorkingTimeException.WorkplaceUID
					entity.TätigkeitUID = defaultWorkingTimeException.ActivityUID
					entity.ZeittypUID = defaultWorkingTimeException.TimeTypeUID
					entity.Start = defaultWorkingTimeException.Start
					entity.Ende = defaultWorkingTimeException.End
					entity.Pause = defaultWorkingTimeException.RemainingWorkingTimePause
					entity.Bezeichnung = defaultWorkingTimeException.Title
					' Enum values are stored as their integer values, matching the CType casts
					' used when reading.
					entity.Anpassungsmethode = CInt(defaultWorkingTimeException.AdaptionMethod)
					entity.Priorität = defaultWorkingTimeException.Priority
					entity.SollStunden = defaultWorkingTimeException.DefaultHours
					entity.SollTage = defaultWorkingTimeException.DefaultDays
					entity.FehlStunden = defaultWorkingTimeException.DefaultAbsenceHours
					entity.FehlTage = defaultWorkingTimeException.DefaultAbsenceDays
					entity.Montag = defaultWorkingTimeException.Monday
					entity.Dienstag = defaultWorkingTimeException.Tuesday
					entity.Mittwoch = defaultWorkingTimeException.Wednesday
					entity.Donnerstag = defaultWorkingTimeException.Thursday
					entity.Freitag = defaultWorkingTimeException.Friday
					entity.Samstag = defaultWorkingTimeException.Saturday
					entity.Sonntag = defaultWorkingTimeException.Sunday
					entity.Von = defaultWorkingTimeException.From
					entity.Bis = defaultWorkingTimeException.Until
					entity.ArbeitVon = defaultWorkingTimeException.RemainingWorkingTimeFrom
					entity.ArbeitBis = defaultWorkingTimeException.RemainingWorkingTimeUntil
					entity.Stempelstatus = CInt(defaultWorkingTimeException.TimestampState)
					entity.EinsätzeErstellen = CInt(defaultWorkingTimeException.CreatePlans)
					entity.Notiz = defaultWorkingTimeException.Note
					entity.ZeitraumKategorieUID = defaultWorkingTimeException.TimeSpanCategoryUID
					entity.ZeitraumGruppeUID = defaultWorkingTimeException.TimeSpanGroupyUID
					entity.ZeitraumUID = defaultWorkingTimeException.TimeSpanUID
					entity.ZeitraumKategorieOperator = CInt(defaultWorkingTimeException.TimeSpanCategoryOperator)
					entity.ZeitraumGruppeOperator = CInt(defaultWorkingTimeException.TimeSpanGroupOperator)
					entity.ZeitraumOperator = CInt(defaultWorkingTimeException.TimeSpanOperator)

				End If
			Next
		End Sub

		Private Sub SaveDeletedDefaultWorkingTimeExceptions(context As Entities)

			' Key-only rows attached as Deleted let the context delete by key without first
			' loading each row.
			Dim items = _deleted.Select(
				Function(d)
					Return New ADR_SollzeitenAusnahmen With {
						.SollzeitenAusnahmeUID = d
					}
				End Function)

			For Each item In items
				context.Entry(item).State = EntityState.Deleted
			Next

		End Sub

		Private Sub SaveNewDefaultWorkingTimeExceptions(context As Entities)

			' Mirrors the update mapping plus the key; a field added to the model must be added
			' here, in SaveChangedDefaultWorkingTimeExceptions and in
			' GetDefaultWorkingTimeExceptions.
			Dim entities = _added.Select(
				Function(t)
					Return New ADR_SollzeitenAusnahmen With {
						.SollzeitenAusnahmeUID = t.DefaultWorkingTimeExceptionUID,
						.BeschäftigungUID = t.EmploymentUID,
						.ArbeitsplatzUID = t.WorkplaceUID,
						.TätigkeitUID = t.ActivityUID,
						.ZeittypUID = t.TimeTypeUID,
					 .Start = t.Start,
						.Ende = t.End,
						.Pause = t.RemainingWorkingTimePause,
						.Bezeichnung = t.Title,
						.Anpassungsmethode = CInt(t.AdaptionMethod),
					 .Priorität = t.Priority,
						.SollStunden = t.DefaultHours,
						.SollTage = t.DefaultDays,
						.FehlStunden = t.DefaultAbsenceHours,
						.FehlTage = t.DefaultAbsenceDays,
						.Montag = t.Monday,
						.Dienstag = t.Tuesday,
						.Mittwoch = t.Wednesday,
						.Donnerstag = t.Thursday,
						.Freitag = t.Friday,
						.Samstag = t.Saturday,
						.Sonntag = t.Sunday,
						.Von = t.From,
						.Bis = t.Until,
						.ArbeitVon = t.RemainingWorkingTimeFrom,
						.ArbeitBis = t.RemainingWorkingTimeUntil,
						.Stempelstatus = CInt(t.TimestampState),
						.EinsätzeErstellen = CInt(t.CreatePlans),
						.Notiz = t.Note,
						.ZeitraumKategorieUID = t.TimeSpanCategoryUID,
						.ZeitraumGruppeUID = t.TimeSpanGroupyUID,
						.ZeitraumUID = t.TimeSpanUID,
						.ZeitraumKategorieOperator = CInt(t.TimeSpanCategoryOperator),
						.ZeitraumGruppeOperator = CInt(t.TimeSpanGroupOperator),
						.ZeitraumOperator = CInt(t.TimeSpanOperator)}
				End Function)

			' AddRange runs the lazy Select once and marks each built row as Added.
			context.ADR_SollzeitenAusnahmenSet.AddRange(entities)

		End Sub


		Public Function GetDefaultWorkingTimeException(defaultWorkingTimeExceptionUID As Guid) As DefaultWorkingTimeException Implements IDefaultWorkingTimeExceptionRepository.GetDefaultWorkingTimeException

			' Pending items take precedence over the database, so a caller gets back the object it
			' edited and not its stored state.
			Dim defaultWorkingTimeException = (From t In _changed.Union(_added)
											   Where t.DefaultWorkingTimeExceptionUID = defaultWorkingTimeExceptionUID).FirstOrDefault

			' A UID queued for deletion yields Nothing without any query, even though its row is
			' still stored until the next save.
			If defaultWorkingTimeException Is Nothing AndAlso Not _deleted.Contains(defaultWorkingTimeExceptionUID) Then

				Using context = _contextFactory().SetAsReadOnly
					' The projection is still a query here, so the UID filter and FirstOrDefault
					' run in SQL inside the Using block.
					defaultWorkingTimeException = (From x In GetDefaultWorkingTimeExceptions(context)
												   Where x.DefaultWorkingTimeExceptionUID = defaultWorkingTimeExceptionUID).
														FirstOrDefault
				End Using

			End If

			Return defaultWorkingTimeException

		End Function

		''' <summary>
		''' Not part of the interface under this name; the interface's
		''' GetDefaultWorkingTimeExceptions forwards here.
		''' </summary>
		Public Function GetEmploymentdefaultWorkingTimeExceptions(employmentUID As Guid) As List(Of DefaultWorkingTimeException)

			Using context = _contextFactory().SetAsReadOnly

				Dim pendingItems = From t In _changed.Union(_added)
								   Where t.EmploymentUID = employmentUID
				' Stored rows whose UID has a pending version or deletion are left out, so the pending
				' version replaces them rather than appearing twice.
				Dim invalidUIDs = (From t In pendingItems
								   Select t.DefaultWorkingTimeExceptionUID).Union(_deleted).ToList
				' Stored rows are loaded first, then pending items are appended in memory.
				' Example: stored A, B and C for the employment, B changed, C deleted and D added
				' gives A, the pending B and D.
				Return (From t In GetDefaultWorkingTimeExceptions(context)
						Where t.EmploymentUID = employmentUID AndAlso
						Not invalidUIDs.Contains(t.DefaultWorkingTimeExceptionUID)).ToList.
						Union(pendingItems).ToList

			End Using

		End Function

		''' <summary>
		''' Returns a query that has not run yet, so callers' Where clauses are translated to SQL;
		''' it must be enumerated before its context is disposed, as both callers do inside their
		''' Using blocks.
		''' </summary>
		Private Function GetDefaultWorkingTimeExceptions(context As Entities) As IQueryable(Of DefaultWorkingTimeException)

			' Nullable UID and number columns come back as their defaults (Guid.Empty, 0) through
			' If(column, Guid.Empty), so a null column cannot be told apart from a stored default.
			' Integer columns are cast to their enums.
			Return From t In context.ADR_SollzeitenAusnahmenSet
				   Select New DefaultWorkingTimeException With {
				.DefaultWorkingTimeExceptionUID = t.SollzeitenAusnahmeUID,
				      .EmploymentUID = t.BeschäftigungUID,
				      .WorkplaceUID = If(t.ArbeitsplatzUID, Guid.Empty),
				      .ActivityUID = If(t.TätigkeitUID, Guid.Empty),
				      .TimeTypeUID = If(t.ZeittypUID, Guid.Empty),
				      .Start = t.Start,
				      .End = t.Ende,
				      .RemainingWorkingTimePause = t.Pause,
				      .Title = t.Bezeichnung,
				      .AdaptionMethod = CType(t.Anpassungsmethode, HumanResourcesEnums.MitarbeiterSollzeitenAusnahmeEnum),
				      .Priority = t.Priorität,
				      .DefaultHours = t.SollStunden,
				      .DefaultDays = t.SollTage,
				      .DefaultAbsenceHours = t.FehlStunden,
				      .DefaultAbsenceDays = t.FehlTage,
				      .Monday = t.Montag,
				      .Tuesday = t.Dienstag,
				      .Wednesday = t.Mittwoch,
				      .Thursday = t.Donnerstag,
				      .Friday = t.Freitag,
				      .Saturday = t.Samstag,
				      .Sunday = t.Sonntag,
				      .From = t.Von,
				      .Until = t.Bis,
				      .RemainingWorkingTimeFrom = t.ArbeitVon,
				      .RemainingWorkingTimeUntil = t.ArbeitBis,
				      .TimestampState = CType(t.Stempelstatus, HumanResourcesEnums.ZeitenStatusEinsatz),
				      .CreatePlans = CType(t.EinsätzeErstellen, HumanResourcesEnums.SollzeitenAusnahmeEinsatzErzeugenEnum),
				      .Note = t.Notiz,
				      .TimeSpanCategoryUID = If(t.ZeitraumKategorieUID, Guid.Empty),
				      .TimeSpanGroupyUID = If(t.ZeitraumGruppeUID, Guid.Empty),
				      .TimeSpanUID = If(t.ZeitraumUID, Guid.Empty),
				      .TimeSpanCategoryOperator = CType(t.ZeitraumKategorieOperator, HumanResourcesEnums.OperatorEnum),
				      .TimeSpanGroupOperator = CType(t.ZeitraumGruppeOperator, HumanResourcesEnums.OperatorEnum),
				      .TimeSpanOperator = CType(t.ZeitraumOperator, HumanResourcesEnums.OperatorEnum)}

		End Function


		''' <summary>
		''' Private explicit implementation, so the interface method is reached only through an
		''' interface reference.
		''' </summary>
		Private Function IDefaultWorkingTimeExceptionRepository_GetDefaultWorkingTimeExceptions(employmentUID As Guid) As List(Of DefaultWorkingTimeException) Implements IDefaultWorkingTimeExceptionRepository.GetDefaultWorkingTimeExceptions
			Return GetEmploymentdefaultWorkingTimeExceptions(employmentUID)
		End Function


	End Class

End Namespace
