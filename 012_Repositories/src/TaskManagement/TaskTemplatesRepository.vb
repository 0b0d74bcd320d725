' Keeps pending additions, edits and deletions of task templates in memory and writes them to the
' database in one pass, using a fresh Entities context from the injected factory for each read or
' save. Reads merge that pending state with stored rows: GetItem looks in the changed and new sets
' before querying, and GetItems swaps stored rows for their in-memory versions. SaveChanges stages
' the changed, deleted and new sets in that order on one context, commits, and only then clears
' the sets. ClearChanges discards pending work without touching the database.
Imports Models.TaskManagement
Imports Models.Repositories
Imports Lorvator.DataModels.HumanResources

Namespace TaskManagement

Partial Public Class TaskTemplatesRepository
    Implements IGenericRepository(Of TaskTemplate), Models.IRepository

    ''' <summary>
    ''' Invoked once per database read or save; each context it returns is disposed by the
    ''' surrounding Using block.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Edited templates are held as objects, so a later read returns the caller's edited instance
    ''' rather than a stored copy.
    ''' </summary>
    Private _changedTemplates As New HashSet(Of TaskTemplate)
    ''' <summary>
    ''' Deletions are tracked by TemplateUID only, because the stored row is removed by id.
    ''' </summary>
    Private _deletedTemplates As New HashSet(Of Guid)
    ''' <summary>
    ''' A template in this set is never also in the changed set, because MarkAsChanged skips it.
    ''' </summary>
    Private _newTemplates As New HashSet(Of TaskTemplate)

    Public Sub New(contextFactory As Func(Of Entities))
        ' Rejecting Nothing here means the later Invoke calls cannot hit a missing factory.
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(item As TaskTemplate) Implements IGenericRepository(Of TaskTemplate).Add
        ' Nothing and repeated adds are ignored, so each template is inserted once.
        If item IsNot Nothing AndAlso Not _newTemplates.Contains(item) Then
            _newTemplates.Add(item)
        End If
    End Sub

    Public Sub Delete(item As TaskTemplate) Implements IGenericRepository(Of TaskTemplate).Delete
        If item IsNot Nothing AndAlso Not _deletedTemplates.Contains(item.TemplateUID) Then
            ' Deleting a template that was only added cancels its insert, so nothing reaches the
            ' database; a stored template is instead queued by id for removal.
            If _newTemplates.Contains(item) Then
                _newTemplates.Remove(item)
            Else
                _deletedTemplates.Add(item.TemplateUID)
            End If
            ' Drops any pending edit so no update is staged for a row being removed.
            _changedTemplates.Remove(item)
        End If
    End Sub

    Public Sub MarkAsChanged(item As TaskTemplate) Implements IGenericRepository(Of TaskTemplate).MarkAsChanged
        ' New templates are written whole by SaveNewTemplates, so their later edits need no
        ' tracking.
        If item IsNot Nothing AndAlso Not _changedTemplates.Contains(item) AndAlso Not _newTemplates.Contains(item) Then
            _changedTemplates.Add(item)
        End If
    End Sub

    Public Function GetItem(id As Guid) As TaskTemplate Implements IGenericRepository(Of TaskTemplate).GetItem
        ' Pending in-memory versions take precedence over the database, which is queried only when
        ' neither set holds the id.
        Dim template As TaskTemplate = _changedTemplates.FirstOrDefault(Function(x) x.TemplateUID = id)
        If template Is Nothing Then template = _newTemplates.FirstOrDefault(Function(x) x.TemplateUID = id)
        ' A queued deletion hides the stored row, so the result is Nothing for a deleted or
        ' unknown id.
        If template Is Nothing AndAlso Not _deletedTemplates.Contains(id) Then
            Using context As Entities = _contextFactory.Invoke
                template = (From x In GetTemplates(context) Where x.TemplateUID = id).FirstOrDefault
            End Using
        End If
        Return template
    End Function

    ''' <summary>
    ''' Get multiple templates from the repository, using the given <paramref name="query" />
    ''' </summary>
    ''' <param name="query">The query used to filter the templates</param>
    Public Function GetItems(query As IQuery(Of TaskTemplate)) As IEnumerable(Of TaskTemplate) Implements IGenericRepository(Of TaskTemplate).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
        Using context As Entities = _contextFactory.Invoke
            ' With any pending work the stored rows must be merged with the in-memory ones;
            ' otherwise the database answer alone is complete.
            If _changedTemplates.Count > 0 OrElse _deletedTemplates.Count > 0 OrElse _newTemplates.Count > 0 Then
                Return GetTemplatesWithQuery(context, query)
            Else
                ' ToList runs the query while the context is still open; a deferred query would
                ' fail once the Using block disposes it.
                Return GetTemplates(context).Where(query.AsExpression).ToList
            End If
        End Using
    End Function

    ''' <summary>
    ''' The templates with the names of their folder, context, editor, team and type, and the
    ''' number of their actions.
    ''' </summary>
    Private Function GetTemplates(context As Entities) As IQueryable(Of TaskTemplate)
        ' Each Group Join with DefaultIfEmpty is a left outer join, so a template with no matching
        ' folder, context, editor, team or type is still returned with empty names, and its
        ' context or type colour set to -1. NumberOfActions is counted per template inside the
        ' same query.
        Return From x In context.TaskVorlagenSet
               Group Join p In context.FST_ProjekteSet On x.ProjektUID Equals p.ProjektUID Into folders = Group
               From folder In folders.DefaultIfEmpty()
               Group Join c In context.TaskKontexteSet On x.KontextUID Equals c.KontextUID Into contexts = Group
               From taskContext In contexts.DefaultIfEmpty()
               Group Join e In context.ADR_BeschäftigungenSet On x.BearbeiterUID Equals e.BeschäftigungUID Into editors = Group
               From editor In editors.DefaultIfEmpty()
               Group Join t In context.FST_TeamsSet On x.TeamUID Equals t.TeamUID Into teams = Group
               From team In teams.DefaultIfEmpty()
               Group Join y In context.TypenSet On x.TypUID Equals y.TypUID Into types = Group
               From type In types.DefaultIfEmpty()
               Select New TaskTemplate With {
                   .TemplateUID = x.VorlageUID, .ParentUID = If(x.ParentUID, Guid.Empty), .RootUID = If(x.StammUID, Guid.Empty), .Color = x.Farbe,
                   .Id = x.Id, .IdPrefix = x.IdPrefix, .Marker = x.Markierung, .PlanCosts = x.Plankosten, .PlanDurationDays = x.PlanDauerTage,
                   .PlanDurationHours = x.PlanDauerStd, .Price = x.Preis, .Priority = x.Prio, .Privacy = x.Privat, .ProjectSelection = x.Projektauswahl,
                   .Stars = x.Stars, .Step = x.Step, .Title = x.Titel, .Text = x.Text, .RtfText = x.RTFText, .HTMLText = x.HTMLText,
                   .BusinessUID = x.BetriebUID, .DepartmentUID = x.AbteilungUID, .ProjectUID = x.ProjektUID, .ProjectName = folder.Bezeichnung,
                   .ProjectShortName = folder.Kürzel, .ContextUID = x.KontextUID, .ContextName = taskContext.Bezeichnung, .ContextShortName = taskContext.Kürzel,
                   .ContextIcon = taskContext.Symbole.SymbolKlein, .ContextColor = If(taskContext Is Nothing, -1, taskContext.Farbe),
                   .EditorUID = x.BearbeiterUID, .EditorName = editor.ADR.Rufname, .TeamUID = x.TeamUID, .TeamName = team.Bezeichnung,
                   .TypeUID = x.TypUID, .TypeName = type.Bezeichnung, .TypeShortName = type.Kürzel, .TypeIcon = type.Symbole.SymbolKlein,
                   .TypeColor = If(type Is Nothing, -1, type.Farbe),
                   .NumberOfActions = context.TaskVorlagenActionsSet.Count(Function(a) a.TaskVorlageUID = x.VorlageUID)}
    End Function

    Private Function GetTemplatesWithQuery(context As Entities, query As IQuery(Of TaskTemplate)) As IEnumerable(Of TaskTemplate)
        ' Stored rows for edited or deleted ids are excluded, so an edited template is not listed
        ' twice and a deleted one not at all.
        Dim changedIDs As IEnumerable(Of Guid) = _changedTemplates.Select(Function(x) x.TemplateUID).Union(_deletedTemplates)
        ' get all unchanged templates matching the filter from the database
        Dim result As List(Of TaskTemplate) = GetTemplates(context).
            Where(Function(x) Not changedIDs.Contains(x.TemplateUID)).
            Where(query.AsExpression).
            ToList

        ' add the changed and new templates matching the filter
        Dim changedTemplates As IEnumerable(Of TaskTemplate) = _changedTemplates.
            Union(_newTemplates).
            AsQueryable.
            Where(query.AsExpression)
        ' The in-memory templates are filtered with the same expression and appended after the
        ' stored rows. For example, if the database matches A and B and B has a pending edit, the
        ' result is A followed by the edited B.
        result.AddRange(changedTemplates)
        Return result
    End Function

    Public Sub ClearChanges() Implements Models.IRepository.ClearChanges, IGenericRepository(Of TaskTemplate).ClearChanges
        _changedTemplates.Clear()
        _deletedTemplates.Clear()
        _newTemplates.Clear()
    End Sub

    Public Sub SaveChanges() Implements Models.IRepository.SaveChanges, IGenericRepository(Of TaskTemplate).SaveChanges
        ' Nothing pending means no context is created and nothing is written.
        If _changedTemplates.Count <> 0 OrElse _deletedTemplates.Count <> 0 OrElse _newTemplates.Count <> 0 Then
            Using context As Entities = _contextFactory.Invoke
                ' Opening the connection explicitly keeps it open across the lookups in the three
                ' save steps and the commit.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Reached only after the commit succeeds, so if it throws the pending sets remain
                ' for another attempt.
                ClearChanges()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Stages all pending work on the caller's context without committing or clearing; the caller
    ''' must call context.SaveChanges and then ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedTemplates.Count > 0 Then SaveChangedTemplates(context)
        If _deletedTemplates.Count > 0 Then SaveDeletedTemplates(context)
        If _newTemplates.Count > 0 Then SaveNewTemplates(context)
    End Sub

    Private Sub SaveDeletedTemplates(context As Entities)
        ' The template rows are removed together with their action rows and visibility rows, all
        ' matched by template id.
        Dim deleted = (From x In context.TaskVorlagenSet Where _deletedTemplates.Contains(x.VorlageUID))
        context.TaskVorlagenSet.RemoveRange(deleted.ToList)

        Dim deletedActionItems = (From x In context.TaskVorlagenActionsSet Where _deletedTemplates.Contains(x.TaskVorlageUID))
        context.TaskVorlagenActionsSet.RemoveRange(deletedActionItems.ToList)

        Dim deletedViewItems = (From x In context.TaskVorlagenSichtbarkeitenSet Where _deletedTemplates.Contains(x.VorlageUID))
        context.TaskVorlagenSichtbarkeitenSet.RemoveRange(deletedViewItems.ToList)
    End Sub

    Private Sub SaveChangedTemplates(context As Entities)
        ' New and deleted templates are excluded, so only existing, surviving rows are updated;
        ' their entities are then loaded in one query.
        Dim changedWithoutNew = _changedTemplates.Except(_newTemplates).Where(Function(x) Not _deletedTemplates.Contains(x.TemplateUID)).ToList
        Dim changedIDs = changedWithoutNew.Select(Function(y) y.TemplateUID)
        Dim changed = context.TaskVorlagenSet.Where(Function(x) changedIDs.Contains(x.VorlageUID)).ToList

        For Each template In changedWithoutNew
            Dim entity = changed.FirstOrDefault(Function(x) x.VorlageUID = template.TemplateUID)
            ' A template whose row no longer exists in the database is skipped without error.
            If entity Is Nothing Then
                Continue For
            Else
                entity.AbteilungUID = template.DepartmentUID
                entity.BearbeiterUID = template.EditorUID
                entity.BetriebUID = template.BusinessUID
                entity.Farbe = template.Color
                entity.HTMLText = template.HTMLText
                entity.Id = template.Id
                entity.IdPrefix = template.IdPrefix
                entity.KontextUID = template.ContextUID
                entity.Markierung = template.Marker
                ' Guid.Empty is stored as null, reversing the mapping in GetTemplates, which reads
                ' a null parent as Guid.Empty; the root id is handled the same way.
                entity.ParentUID = If(template.ParentUID <> Guid.Empty, template.ParentUID, CType(Nothing, Guid?))
                entity.PlanDauerStd = template.PlanDurationHours
                entity.PlanDauerTage = template.PlanDurationDays
                entity.Plankosten = template.PlanCosts
                entity.Preis = template.Price
                entity.Prio = template.Priority
                entity.Privat = template.Privacy
                entity.Projektauswahl = template.ProjectSelection
                entity.ProjektUID = template.ProjectUID
                entity.RTFText = template.RtfText
                entity.StammUID = If(template.RootUID <> Guid.Empty, template.RootUID, CType(Nothing, Guid?))
                entity.Stars = template.Stars
                entity.Step = template.Step
                entity.TeamUID = template.TeamUID
                entity.Text = template.Text
                entity.Titel = template.Title
                entity.TypUID = template.TypeUID
            End If
        Next

    End Sub

    Private Sub SaveNewTemplates(context As Entities)
        ' The caller's TemplateUID becomes the row key; display fields such as names and
        ' NumberOfActions come only from joins when reading and are not stored.
        Dim newTemplates = _newTemplates.Select(Function(x) New TaskVorlagen With {
                .AbteilungUID = x.DepartmentUID,
                .BearbeiterUID = x.EditorUID,
                .BetriebUID = x.BusinessUID,
                .Farbe = x.Color,
                .HTMLText = x.HTMLText,
                .Id = x.Id,
                .IdPrefix = x.IdPrefix,
                .KontextUID = x.ContextUID,
                .Markierung = x.Marker,
                .ParentUID = If(x.ParentUID <> Guid.Empty, x.ParentUID, CType(Nothing, Guid?)),
                .PlanDauerStd = x.PlanDurationHours,
                .PlanDauerTage = x.PlanDurationDays,
                .Plankosten = x.PlanCosts,
                .Preis = x.Price,
                .Prio = x.Priority,
                .Privat = x.Privacy,
                .Projektauswahl = x.ProjectSelection,
                .ProjektUID = x.ProjectUID,
                .RTFText = x.RtfText,
                .StammUID = If(x.RootUID <> Guid.Empty, x.RootUID, CType(Nothing, Guid?)),
                .Stars = x.Stars,
                .Step = x.Step,
                .TeamUID = x.TeamUID,
                .Text = x.Text,
                .Titel = x.Title,
                .TypUID = x.TypeUID,
                .VorlageUID = x.TemplateUID
            }).ToList

        ' The rows are only attached here and are inserted when the context's SaveChanges commits.
        context.TaskVorlagenSet.AddRange(newTemplates)
    End Sub

End Class

End Namespace
