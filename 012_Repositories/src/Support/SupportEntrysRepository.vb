' Keeps support tasks in memory as pending additions, edits and deletions and writes them to the
' task table on save. Reads go through one left-joined query that adds display names for the
' related records and filters to support-type tasks. The lookup methods also fill the mark name
' and optional mark icon. Changes are made with Add, MarkAsChanged and Delete. They reach the
' database either through the parameterless SaveChanges, which uses its own context, or through
' SaveChanges(context), where the caller commits. ClearChanges drops everything pending after a
' commit. GetSupportEntry prefers pending edited or new entries over database rows, so callers see
' unsaved edits.
Imports Lorvator
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Repositories
Imports Models.Support
Imports ViewModels.Services

Namespace Support
    Partial Public Class SupportEntrysRepository
        Implements ISupportEntrysRepository

#Region "Fields"

        Private _contextFactory As Func(Of Entities)
        Private _enumNamesService As IEnumNamesService

        ''' <summary>
        ''' Pending state between saves. New entries are inserted whole, deletions are kept only as
        ''' task UIDs, and changed entries are copied onto their loaded rows.
        ''' </summary>
        Private _newSupportEntrys As New HashSet(Of SupportEntry)
        Private _deletedSupportEntrys As New HashSet(Of Guid)
        Private _changedSupportEntrys As New HashSet(Of SupportEntry)

        ''' <summary>
        ''' Maps each mark value to icon bytes. When it is Nothing, MarkIcon is left untouched on
        ''' loaded entries.
        ''' </summary>
        Private _markIcons As Dictionary(Of TaskMarkierungen, Byte())

#End Region ' Felder

#Region "Constructor"

        ''' <summary>
        ''' MarkIcons is optional. EnumNamesService is used for every loaded entry's MarkName, so
        ''' the lookup methods need it to be set.
        ''' </summary>
        Public Sub New(ContextFactory As Func(Of Entities), EnumNamesService As IEnumNamesService, Optional MarkIcons As Dictionary(Of TaskMarkierungen, Byte()) = Nothing)
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))

            _contextFactory = ContextFactory
            _enumNamesService = EnumNamesService
            _markIcons = MarkIcons
        End Sub

#End Region ' Konstruktor

#Region "Methods"

        Public Sub Add(entry As SupportEntry) Implements ISupportEntrysRepository.Add
            ' Nothing is ignored, and adding the same entry again leaves a single pending insert.
            If entry IsNot Nothing AndAlso Not _newSupportEntrys.Contains(entry) Then _newSupportEntrys.Add(entry)
        End Sub

        Public Sub Delete(entry As SupportEntry) Implements ISupportEntrysRepository.Delete
            If entry IsNot Nothing Then
                ' An entry that was only added and never saved is just dropped from the pending
                ' inserts, with no database delete. Any other entry is queued by TaskUID. Either
                ' way, it is removed from the pending edits so it is not updated as well.
                If _newSupportEntrys.Contains(entry) Then _newSupportEntrys.Remove(entry) Else _deletedSupportEntrys.Add(entry.TaskUID)
                _changedSupportEntrys.Remove(entry)
            End If
        End Sub

        Public Sub MarkAsChanged(entry As SupportEntry) Implements ISupportEntrysRepository.MarkAsChanged
            If entry IsNot Nothing AndAlso Not _changedSupportEntrys.Contains(entry) Then _changedSupportEntrys.Add(entry)
        End Sub

        ''' <summary>
        ''' Called after a successful commit, and by the unit of work, so the next save does not
        ''' repeat the same work.
        ''' </summary>
        Public Sub ClearChanges() Implements ISupportEntrysRepository.ClearChanges
            _newSupportEntrys.Clear()
            _deletedSupportEntrys.Clear()
            _changedSupportEntrys.Clear()
        End Sub

        Public Sub SaveChanges() Implements ISupportEntrysRepository.SaveChanges
            ' A standalone save: it opens its own context and commits right away, unlike the
            ' overload below, where the caller commits.
            Using context As Entities = _contextFactory.Invoke
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()

                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Only queues the work on the given context. The caller must call context.SaveChanges and
        ''' then ClearChanges. Edits are applied first, then removals, then inserts, and each step
        ''' is skipped when its set is empty.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedSupportEntrys.Count > 0 Then SaveChangedSupportEntrys(context)
            If _deletedSupportEntrys.Count > 0 Then SaveRemoveSupportEntrys(context)
            If _newSupportEntrys.Count > 0 Then SaveNewSupportEntrys(context)
        End Sub

        Private Sub SaveRemoveSupportEntrys(context As Entities)
            ' Loads the task rows whose UID is in the deleted set and marks them for removal. UIDs
            ' with no row are simply not matched.
            context.TasksSet.RemoveRange(context.TasksSet.Where(Function(s) _deletedSupportEntrys.Contains(s.TaskUID)))
        End Sub

        Private Sub SaveNewSupportEntrys(context As Entities)
            ' Builds one Tasks row for each pending entry, all fields copied, in the same mapping
            ' as the update below. StatusUID is set to Nothing when StateUID is empty. The creator
            ' and the customer IDs go through the same If checks, and the customer and contact
            ' partner IDs are taken only when their Is…Set flag is true. Select is lazy, so the
            ' rows are created when AddRange enumerates them.
            Dim query = _newSupportEntrys.Select(Function(x) New DataModels.HumanResources.Tasks() With {.TaskUID = x.TaskUID,
                                                                                                   .AbteilungUID = x.DepartmentUID,
                                                                                                   .BetriebUID = x.BusinessUID,
                                                                                                   .ProjektUID = x.ProjectUID,
                                                                                                   .StatusUID = If(x.StateUID = Guid.Empty, Nothing, x.StateUID),
                                                                                                   .Markierung = x.Mark,
                                                                                                   .Titel = x.Titel,
                                                                                                   .Text = x.Text,
                                                                                                   .TicketId = x.TicketID,
                                                                                                   .RTFText = x.RTFText,
                                                                                                   .Id = x.SortID,
                                                                                                   .Von = x.StartDate,
                                                                                                   .Bis = x.EndDate,
                                                                                                   .ErinnerungAm = x.RemindDate,
                                                                                                   .Fälligkeit = x.SettlementDate,
                                                                                                   .NotificationLevel = x.NotificationLevel,
                                                                                                   .ErstellerUID = If(x.CreatorUID = Nothing, Nothing, x.CreatorUID),
                                                                                                   .ErstelltAm = x.CreationDay,
                                                                                                   .KundeUID = If(x.IsCustomerSet = False, Nothing, x.CustomerUID),
                                                                                                   .AnsprechpartnerUID = If(x.IsCustomerPartnerSet = False, Nothing, x.CustomerContactPartnerUID),
                                                                                                   .BearbeiterUID = x.EditorUID,
                                                                                                   .Art = x.TaskTyp,
                                                                                                   .ParentTaskUID = x.ParentUID,
                                                                                                   .GeplantVon = x.PlannedStart,
                                                                                                   .GeplantBis = x.PlannedEnd})
            ' Adds the rows to the context as inserts. They are written when the caller saves the
            ' context.
            context.TasksSet.AddRange(query)
        End Sub

        Private Sub SaveChangedSupportEntrys(context As Entities)
            Dim uids = _changedSupportEntrys.Select(Function(x) x.TaskUID)
            ' Fetches all edited rows in one query and keys them by TaskUID, so the loop needs no
            ' query per entry.
            Dim supportEntrys = context.TasksSet.
                                    Where(Function(x) uids.Contains(x.TaskUID)).
                                    ToDictionary(Function(s) s.TaskUID, Function(s) s)
            Dim dataEntry As DataModels.HumanResources.Tasks = Nothing
            For Each entry In _changedSupportEntrys
                ' An entry whose row is no longer in the table (for example, deleted elsewhere) is
                ' skipped without an error. Found rows are tracked by the context, so the
                ' assignments below become updates on save.
                If supportEntrys.TryGetValue(entry.TaskUID, dataEntry) Then
                    dataEntry.TaskUID = entry.TaskUID
                    dataEntry.AbteilungUID = entry.DepartmentUID
                    dataEntry.BetriebUID = entry.BusinessUID
                    dataEntry.ProjektUID = entry.ProjectUID
                    dataEntry.StatusUID = If(entry.StateUID = Guid.Empty, Nothing, entry.StateUID)
                    dataEntry.Markierung = entry.Mark
                    dataEntry.Titel = entry.Titel
                    dataEntry.Text = entry.Text
                    dataEntry.TicketId = entry.TicketID
                    dataEntry.RTFText = entry.RTFText
                    dataEntry.Id = entry.SortID
                    dataEntry.Von = entry.StartDate
                    dataEntry.Bis = entry.EndDate
                    dataEntry.Fälligkeit = entry.SettlementDate
                    dataEntry.ErinnerungAm = entry.RemindDate
                    dataEntry.NotificationLevel = entry.NotificationLevel
                    dataEntry.ErstellerUID = If(entry.CreatorUID = Nothing, Nothing, entry.CreatorUID)
                    dataEntry.ErstelltAm = entry.CreationDay
                    dataEntry.KundeUID = If(entry.IsCustomerSet = False, Nothing, entry.CustomerUID)
                    dataEntry.AnsprechpartnerUID = If(entry.IsCustomerPartnerSet = False, Nothing, entry.CustomerContactPartnerUID)
                    dataEntry.BearbeiterUID = entry.EditorUID
                    dataEntry.Art = entry.TaskTyp
                    dataEntry.ParentTaskUID = entry.ParentUID
                    dataEntry.GeplantVon = entry.PlannedStart
                    dataEntry.GeplantBis = entry.PlannedEnd
                End If
            Next
        End Sub

        Public Function GetSupportEntry(id As Guid) As SupportEntry Implements ISupportEntrysRepository.GetSupportEntry
            ' Pending edits are searched first, then pending inserts, so a caller gets the unsaved
            ' in-memory object rather than the stored row. Those in-memory entries are returned as
            ' they are, without refreshing MarkName or MarkIcon.
            Dim result = _changedSupportEntrys.FirstOrDefault(Function(x) x.TaskUID = id)

            If result Is Nothing Then
                result = _newSupportEntrys.FirstOrDefault(Function(x) x.TaskUID = id)
            End If

            If result Is Nothing Then
                Using context As Entities = _contextFactory.Invoke
                    ' The query keeps only support-type tasks, so a UID that belongs to another
                    ' task kind returns Nothing, just like an unknown UID.
                    result = GetSupportEntrys(context).FirstOrDefault(Function(x) x.TaskUID = id)
                    If result IsNot Nothing Then
                        result.MarkName = _enumNamesService.GetName(result.Mark)
                        ' A mark missing from the dictionary gives a MarkIcon of Nothing, and with
                        ' no dictionary at all the property is not set.
                        If _markIcons IsNot Nothing Then result.MarkIcon = If(_markIcons.ContainsKey(result.Mark), _markIcons.Item(result.Mark), Nothing)
                    End If
                End Using
            End If
            Return result
        End Function

        ''' <summary>
        ''' The support tasks with the names of their editor, creator, business, department, folder,
        ''' state, customer and contact person.
        ''' </summary>
        Private Function GetSupportEntrys(context As Entities) As IQueryable(Of SupportEntry)
            ' Each Group Join with DefaultIfEmpty is a left outer join, so a task with no editor,
            ' creator, business, department, project, state, customer or contact still appears,
            ' with the matching name fields left empty. With no state row, StateInternal falls
            ' back to AufgabenStatusInternals.Einhängen. The result stays an IQueryable, so
            ' callers can add filters before it runs.
            Return From x In context.TasksSet
                   Where x.Art = TaskArten.Support
                   Group Join e In context.ADR_BeschäftigungenSet On x.BearbeiterUID Equals e.BeschäftigungUID Into editors = Group
                   From editor In editors.DefaultIfEmpty()
                   Group Join c In context.ADR_BeschäftigungenSet On x.ErstellerUID Equals c.BeschäftigungUID Into creators = Group
                   From creator In creators.DefaultIfEmpty()
                   Group Join b In context.FST_BetriebeSet On x.BetriebUID Equals b.BetriebUID Into businesses = Group
                   From business In businesses.DefaultIfEmpty()
                   Group Join d In context.FST_AbteilungenSet On x.AbteilungUID Equals d.AbteilungUID Into departments = Group
                   From department In departments.DefaultIfEmpty()
                   Group Join p In context.FST_ProjekteSet On x.ProjektUID Equals p.ProjektUID Into projects = Group
                   From project In projects.DefaultIfEmpty()
                   Group Join s In context.StatuswerteSet On x.StatusUID Equals s.StatusUID Into states = Group
                   From state In states.DefaultIfEmpty()
                   Group Join k In context.KundenSet On x.KundeUID Equals k.KundeUID Into customers = Group
                   From customer In customers.DefaultIfEmpty()
                   Group Join a In context.AnsprechpartnerSet On x.AnsprechpartnerUID Equals a.AnsprechpartnerUID Into contacts = Group
                   From contact In contacts.DefaultIfEmpty()
                   Select New SupportEntry With {
                       .TaskUID = x.TaskUID, .ParentUID = x.ParentTaskUID, .Titel = x.Titel, .Text = x.Text, .RTFText = x.RTFText, .SortID = x.Id,
                       .TicketID = x.TicketId, .StartDate = x.Von, .EndDate = x.Bis, .SettlementDate = x.Fälligkeit, .RemindDate = x.ErinnerungAm,
                       .NotificationLevel = x.NotificationLevel, .TaskTyp = x.Art, .Mark = x.Markierung, .PlannedStart = x.GeplantVon, .PlannedEnd = x.GeplantBis,
                       .EditorUID = x.BearbeiterUID, .EditorName = editor.ADR.Rufname, .EditorShort = editor.ADR.Kürzel, .EditorImage = editor.ADR.ADR_Fotos.FotoKlein,
                       .CreatorUID = x.ErstellerUID, .CreationDay = x.ErstelltAm, .CreatorName = creator.ADR.Rufname, .CreatorShortName = creator.ADR.Kürzel,
                       .CreatorImage = creator.ADR.ADR_Fotos.FotoKlein,
                       .BusinessUID = x.BetriebUID, .BusinessLong = business.Bezeichnung, .BusinessShort = business.Kürzel,
                       .DepartmentUID = x.AbteilungUID, .DepartmentLong = department.Bezeichnung, .DepartmentShort = department.Kürzel,
                       .ProjectUID = x.ProjektUID, .ProjectLong = project.Bezeichnung, .ProjectShort = project.Kürzel,
                       .StateUID = x.StatusUID, .StateLong = state.Bezeichnung, .StateShort = state.Kürzel, .StateImage = state.Symbole.SymbolKlein,
                       .StateInternal = If(state Is Nothing, AufgabenStatusInternals.Einhängen, state.InternerWert),
                       .CustomerUID = x.KundeUID, .CustomerName = customer.Bezeichnung,
                       .CustomerContactPartnerUID = x.AnsprechpartnerUID, .CustomerContactPartnerName = contact.Rufname}
        End Function

        ''' <summary>
        ''' Applies the caller's filter expression to the joined query on a read-only context.
        ''' ToList runs the query before the context is disposed. MarkName and MarkIcon are then
        ''' filled in memory for each result, because they come from the service and the dictionary
        ''' rather than from the database.
        ''' </summary>
        Private Function GetSupportEntrys(query As IQuery(Of SupportEntry)) As IEnumerable(Of SupportEntry) Implements ISupportEntrysRepository.GetSupportEntrys
            Using context = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()
                Dim result = GetSupportEntrys(context).Where(query.AsExpression).ToList
                For Each m In result
                    m.MarkName = _enumNamesService.GetName(m.Mark)
                    If _markIcons IsNot Nothing Then m.MarkIcon = If(_markIcons.ContainsKey(m.Mark), _markIcons.Item(m.Mark), Nothing)
                Next
                Return result
            End Using
        End Function

#End Region ' Methoden

    End Class

End Namespace
