Imports Models
Imports Models.MeetingManagement
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums

Namespace MeetingManagement
''' <summary>
''' The meetings (Termine) as they are edited, with the names of what they link to.
''' </summary>
<RepositoryComponent>
Public Class MeetingsRepository
	Implements IMeetingsRepository, IDataComponent

	''' <summary>
	''' Each read or save invokes the factory for a new context and disposes it afterwards.
	''' </summary>
	Private ReadOnly _contextFactory As Func(Of Entities)
	''' <summary>
	''' The three sets hold unsaved edits. MarkAsChanged never adds a new meeting to the changed
	''' set, and Delete takes a meeting out of both object sets. A duplicate is ignored, going by
	''' the set's equality.
	''' </summary>
	Private ReadOnly _changedMeetings As New HashSet(Of Meeting)
	''' <summary>
	''' Only ids are kept for deletes, because removing the rows needs nothing else.
	''' </summary>
	Private ReadOnly _deletedMeetings As New HashSet(Of Guid)
	Private ReadOnly _newMeetings As New HashSet(Of Meeting)

	Public Sub New(contextFactory As Func(Of Entities))
		If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
		_contextFactory = contextFactory
	End Sub

	Public Sub Add(meeting As Meeting) Implements IMeetingsRepository.Add
		' A null meeting is ignored.
		If meeting IsNot Nothing Then _newMeetings.Add(meeting)
	End Sub

	Public Sub Delete(meeting As Meeting) Implements IMeetingsRepository.Delete
		If meeting Is Nothing Then Return
		' Remove returns False for a meeting that was never new, so only a stored meeting gets its
		' id queued for deletion.
		If Not _newMeetings.Remove(meeting) Then _deletedMeetings.Add(meeting.MeetingUID)
		_changedMeetings.Remove(meeting)
	End Sub

	Public Sub MarkAsChanged(meeting As Meeting) Implements IMeetingsRepository.MarkAsChanged
		' A new meeting is not tracked as changed, since it is inserted with its current values.
		If meeting IsNot Nothing AndAlso Not _newMeetings.Contains(meeting) Then _changedMeetings.Add(meeting)
	End Sub

	Public Function GetMeeting(id As Guid) As Meeting Implements IMeetingsRepository.GetMeeting
		' The single id goes through the list path, so a pending copy takes the place of the
		' stored meeting, and a deleted one gives Nothing.
		Return GetMeetings({id}).FirstOrDefault()
	End Function

	Public Function GetMeetings(ids As IEnumerable(Of Guid)) As IEnumerable(Of Meeting) Implements IMeetingsRepository.GetMeetings
		' A null list gives an empty array. The ids are copied once so the filter captures a fixed
		' list.
		If ids Is Nothing Then Return New Meeting() {}
		Dim wanted = ids.ToList()
		Return GetMeetings(Function(x) wanted.Contains(x.MeetingUID))
	End Function

	Public Function GetMeetingTemplates() As IList(Of Meeting) Implements IMeetingsRepository.GetMeetingTemplates
		' A template is any meeting whose IsTemplate is not Nein and which is not cancelled.
		' Pending meetings are tested by the same rule.
		Return GetMeetings(Function(x) x.IsTemplate <> TerminIstVorlage.Nein AndAlso Not x.IsDeleted)
	End Function

	''' <summary>
	''' The stored meetings that match, with the unsaved ones in place of their rows.
	''' </summary>
	Private Function GetMeetings(filter As Expressions.Expression(Of Func(Of Meeting, Boolean))) As List(Of Meeting)
		Using context = _contextFactory.Invoke
			context.SetAsReadOnly()
			' Changed and deleted ids are excluded from the stored result. Changed meetings return
			' from memory on the line after next.
			Dim pending = _changedMeetings.Select(Function(x) x.MeetingUID).Union(_deletedMeetings).ToList()
			' The filter is applied after the projection, so it is written against Meeting
			' properties and is translated through the joins. Example: a changed meeting with id X
			' is first removed as pending, then comes back from memory only if it still passes the
			' filter.
			Dim result = GetMeetings(context).Where(Function(x) Not pending.Contains(x.MeetingUID)).Where(filter).ToList()
			' AsQueryable lets the same expression run in memory on the changed and new meetings.
			' A changed meeting that no longer matches is left out entirely.
			result.AddRange(_changedMeetings.Union(_newMeetings).AsQueryable().Where(filter))
			Return result
		End Using
	End Function

	Private Function GetMeetings(context As Entities) As IQueryable(Of Meeting)
		' Every link is a left join through Group Join and DefaultIfEmpty, so a meeting with a
		' missing or empty link is still returned. Its name is then Nothing, and the category or
		' group color is -1.
		Return From x In context.TermineSet
			   Group Join c In context.KategorienSet On x.KategorieUID Equals c.KategorieUID Into categories = Group
			   From category In categories.DefaultIfEmpty()
			   Group Join g In context.GruppenSet On x.GruppeUID Equals g.GruppeUID Into groups = Group
			   From grp In groups.DefaultIfEmpty()
			   Group Join k In context.KundenSet On x.KundeUID Equals k.KundeUID Into customers = Group
			   From customer In customers.DefaultIfEmpty()
			   Group Join a In context.KundenbetriebeSet On x.KundenbetriebUID Equals a.BetriebUID Into addresses = Group
			   From address In addresses.DefaultIfEmpty()
			   Group Join p In context.KundenprojekteSet On x.KundenprojektUID Equals p.KundenprojektUID Into projects = Group
			   From project In projects.DefaultIfEmpty()
			   Group Join tc In context.TaskKontexteSet On x.StandardKontextUID Equals tc.KontextUID Into contexts = Group
			   From taskContext In contexts.DefaultIfEmpty()
			   Group Join f In context.FST_ProjekteSet On x.StandardProjektUID Equals f.ProjektUID Into folders = Group
			   From folder In folders.DefaultIfEmpty()
			   Group Join t In context.TasksSet On x.StandardOberaufgabeUID Equals t.TaskUID Into tasks = Group
			   From parentTask In tasks.DefaultIfEmpty()
			   Group Join s In context.SprintsSet On x.SprintUID Equals s.SprintUID Into sprints = Group
			   From sprint In sprints.DefaultIfEmpty()
			   Select New Meeting With {
				.MeetingUID = x.TerminUID, .BusinessUID = x.BetriebUID, .CompanyUID = x.FirmaUID, .DepartmentUID = x.AbteilungUID,
				.CreatorUID = x.ErstelltVon, .CreatedAt = x.ErstelltAm, .StateUID = x.StatusUID, .Title = x.Titel, .Text = x.Text,
				.Begin = x.Von, .End = x.Bis, .IsWholeDay = x.GanzerTag, .IsOpen = x.TerminIstNochOffen, .IsDeleted = x.Storno,
				.City = x.Ort, .PostCode = x.PLZ, .Street = x.Strasse, .Room = x.Raum, .Location = x.Location, .Private = x.Privat,
				.ReminderAt = x.ErinnerungAm, .ReminderLevel = x.NotifyLevel, .Type = x.Art, .VisibilityLevel = x.Sichtbarkeitslevel,
				.IsTemplate = x.IstVorlage, .DocumentsFolder = x.DokumenteOrdner, .FilesPrefix = x.DokumentePräfix, .FilesSuffix = x.DokumenteSuffix,
				.CategoryUID = x.KategorieUID, .CategoryName = category.Bezeichnung, .CategoryColor = If(category Is Nothing, -1, category.Farbe),
				.GroupUID = x.GruppeUID, .GroupName = grp.Bezeichnung, .GroupColor = If(grp Is Nothing, -1, grp.Farbe),
				.CustomerUID = x.KundeUID, .CustomerName = customer.Bezeichnung,
				.CustomerAddressUID = x.KundenbetriebUID, .CustomerAddressName = address.Bezeichnung,
				.CustomerProjectUID = x.KundenprojektUID, .CustomerProjectName = project.Bezeichnung,
				.DefaultTaskContextUID = x.StandardKontextUID, .DefaultTaskContextName = taskContext.Bezeichnung,
				.DefaultTaskProjectUID = x.StandardProjektUID, .DefaultTaskProjectName = folder.Bezeichnung,
				.DefaultParentTaskUID = x.StandardOberaufgabeUID, .DefaultParentTaskName = parentTask.Titel,
				.SprintUID = x.SprintUID, .SprintName = sprint.Bezeichnung}
	End Function

	''' <summary>
	''' Drops all unsaved edits without touching the database.
	''' </summary>
	Public Sub ClearChanges() Implements IMeetingsRepository.ClearChanges, IRepository.ClearChanges
		_changedMeetings.Clear()
		_deletedMeetings.Clear()
		_newMeetings.Clear()
	End Sub

	Public Sub SaveChanges() Implements IMeetingsRepository.SaveChanges, IRepository.SaveChanges
		' The edits are staged, then saved, and cleared only after the save succeeds, so they are
		' kept if saving throws.
		Using context = _contextFactory.Invoke
			SaveChanges(context)
			context.SaveChanges()
			ClearChanges()
		End Using
	End Sub

	''' <summary>
	''' Stages the edits in a shared context that the caller saves. The pending sets are not cleared
	''' here.
	''' </summary>
	Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
		SaveChanges(context.EntitiesContext)
	End Sub

	''' <summary>
	''' Stages the pending changes in the caller's context, which the caller saves.
	''' </summary>
	Public Sub SaveChanges(context As Entities)
		Dim changedIds = _changedMeetings.Select(Function(x) x.MeetingUID).ToList()
		' One query loads every changed row. A changed meeting whose row is gone is skipped.
		Dim stored = context.TermineSet.Where(Function(x) changedIds.Contains(x.TerminUID)).ToDictionary(Function(x) x.TerminUID)
		Dim row As Termine = Nothing
		For Each meeting In _changedMeetings
			If stored.TryGetValue(meeting.MeetingUID, row) Then CopyTo(meeting, row)
		Next
		' With no deletes, the query is skipped.
		If _deletedMeetings.Count > 0 Then context.TermineSet.RemoveRange(context.TermineSet.Where(Function(x) _deletedMeetings.Contains(x.TerminUID)).ToList())
		For Each meeting In _newMeetings
			' An empty id is replaced and written back to the model before the row is built, so
			' the caller keeps the saved key.
			If meeting.MeetingUID = Guid.Empty Then meeting.MeetingUID = Guid.NewGuid()
			row = New Termine With {.TerminUID = meeting.MeetingUID}
			CopyTo(meeting, row)
			context.TermineSet.Add(row)
		Next
	End Sub

	''' <summary>
	''' CopyTo writes every mapped column except TerminUID. The names and colors from the joined
	''' tables are only read, never written.
	''' </summary>
	Private Shared Sub CopyTo(meeting As Meeting, row As Termine)
		row.BetriebUID = meeting.BusinessUID : row.FirmaUID = meeting.CompanyUID : row.AbteilungUID = meeting.DepartmentUID
		row.ErstelltVon = meeting.CreatorUID : row.ErstelltAm = meeting.CreatedAt : row.StatusUID = meeting.StateUID
		row.Titel = meeting.Title : row.Text = meeting.Text : row.Von = meeting.Begin : row.Bis = meeting.End
		row.GanzerTag = meeting.IsWholeDay : row.TerminIstNochOffen = meeting.IsOpen : row.Storno = meeting.IsDeleted
		row.Ort = meeting.City : row.PLZ = meeting.PostCode : row.Strasse = meeting.Street : row.Raum = meeting.Room
		row.Location = meeting.Location : row.Privat = meeting.Private : row.ErinnerungAm = meeting.ReminderAt
		row.NotifyLevel = meeting.ReminderLevel : row.Art = meeting.Type : row.Sichtbarkeitslevel = meeting.VisibilityLevel
		row.IstVorlage = meeting.IsTemplate : row.DokumenteOrdner = meeting.DocumentsFolder
		row.DokumentePräfix = meeting.FilesPrefix : row.DokumenteSuffix = meeting.FilesSuffix
		row.KategorieUID = meeting.CategoryUID : row.GruppeUID = meeting.GroupUID : row.KundeUID = meeting.CustomerUID
		row.KundenbetriebUID = meeting.CustomerAddressUID : row.KundenprojektUID = meeting.CustomerProjectUID
		row.StandardKontextUID = meeting.DefaultTaskContextUID : row.StandardProjektUID = meeting.DefaultTaskProjectUID
		row.StandardOberaufgabeUID = meeting.DefaultParentTaskUID : row.SprintUID = meeting.SprintUID
	End Sub

End Class
End Namespace
