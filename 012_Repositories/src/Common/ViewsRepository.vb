' Keeps pending additions, edits and deletions of View objects in memory and writes them to the
' AnsichtenSet table as one batch. Reads merge stored rows with these pending sets, so callers see
' their unsaved work. GetView looks in the new set, then the changed set, then the database unless
' the id is queued for deletion. SaveChanges applies the changed, deleted and new sets in that
' order on a fresh context, commits, then empties all three sets.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Common
Imports ViewModels

Namespace Common
    Public Class ViewsRepository
        Implements IViewsRepository

        ''' <summary>
        ''' Invoked once per public read or save; each context it returns is disposed by the Using
        ''' block around that call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        Private _changedViews As HashSet(Of View) = New HashSet(Of View)()
        ''' <summary>
        ''' Deletions keep only the id, since SaveDeletedViews needs just the key to find the stored
        ''' rows.
        ''' </summary>
        Private _deletedViews As HashSet(Of Guid) = New HashSet(Of Guid)()
        Private _newViews As HashSet(Of View) = New HashSet(Of View)()

        Public Sub New(ByVal contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(ByVal view As View) Implements IViewsRepository.Add
            If view Is Nothing Then Exit Sub
            If _newViews.Contains(view) = False Then _newViews.Add(view)
        End Sub

        Public Sub Delete(ByVal view As View) Implements IViewsRepository.Delete
            If view Is Nothing Then Exit Sub
            ' A view that is still only pending as new is dropped from the new set, so nothing
            ' reaches the database. Otherwise its id is queued for deletion. Any pending edit is
            ' discarded too, so SaveChangedViews does not update a row that is being removed.
            If _newViews.Contains(view) Then _newViews.Remove(view) Else _deletedViews.Add(view.ViewUID)
            If _changedViews.Contains(view) Then _changedViews.Remove(view)
        End Sub

        Public Sub MarkAsChanged(ByVal view As View) Implements IViewsRepository.MarkAsChanged
            If view Is Nothing Then Exit Sub
            If _changedViews.Contains(view) = False Then _changedViews.Add(view)
        End Sub

        Public Function GetView(ByVal id As Guid) As View Implements IViewsRepository.GetView
            Dim v = _newViews.FirstOrDefault(Function(x) x.ViewUID = id)
            If v Is Nothing Then v = _changedViews.FirstOrDefault(Function(x) x.ViewUID = id)
            ' A queued deletion returns Nothing here even though the row stays in the database
            ' until saving.
            If v Is Nothing AndAlso Not _deletedViews.Contains(id) Then
                Using dbContext = _contextFactory.Invoke()
                    ' The result is a projected View rather than a tracked entity, so it stays
                    ' usable after the context is disposed.
                    v = GetViews(dbContext).FirstOrDefault(Function(x) x.ViewUID = id)
                End Using
            End If
            Return v
        End Function

        ''' <summary>
        ''' The query is deferred, so the caller must keep the context alive until it has been
        ''' enumerated.
        ''' </summary>
        Public Function GetViews(ByVal context As Entities) As IQueryable(Of View)
            Return From v In context.AnsichtenSet
                   Select New View With {
                       .BusinessUID = v.BetriebUID,
                       .Color = v.Farbe,
                       .DepartmentUID = v.AbteilungUID,
                       .EmploymentUID = v.BeschäftigungUID,
                       .Name = v.Bezeichnung,
                       .SerializationType = CType(v.Serialisierung, ViewSerializations),
                       .Shortname = v.Kürzel,
                       .SortId = v.SortId,
                       .Type = CType(v.Typ, ViewTypes),
                       .ViewData = v.AnsichtsOptionen,
                       .ViewUID = v.AnsichtUID}
        End Function

        ''' <summary>
        ''' Views whose business, department, employment and type are in the filter's lists; a list
        ''' left Nothing does not filter. Pending edits replace their stored rows, and pending
        ''' deletions hide them.
        ''' </summary>
        Public Function GetViews(ByVal filter As ViewFilter) As IEnumerable(Of View) Implements IViewsRepository.GetViews
            Dim matches As Func(Of View, Boolean) =
                Function(v) (filter.Businesses Is Nothing OrElse filter.Businesses.Contains(v.BusinessUID)) AndAlso
                            (filter.Departments Is Nothing OrElse filter.Departments.Contains(v.DepartmentUID)) AndAlso
                            (filter.Employments Is Nothing OrElse filter.Employments.Contains(v.EmploymentUID)) AndAlso
                            (filter.Types Is Nothing OrElse filter.Types.Contains(v.Type))
            ' Stored rows with these ids are left out, so a changed view appears once with its
            ' pending values and a deleted view not at all.
            Dim pendingIds = _changedViews.Select(Function(x) x.ViewUID).Union(_deletedViews).ToList

            Using dbContext = _contextFactory.Invoke()
                ' The id exclusion runs in the database. ToList then materialises the rows, and
                ' the matches delegate filters them in memory, because a compiled delegate cannot
                ' be translated into SQL.
                Dim result = GetViews(dbContext).Where(Function(x) Not pendingIds.Contains(x.ViewUID)).ToList.Where(matches).ToList
                ' Union means a view held in both the new and changed sets is returned only once.
                result.AddRange(_newViews.Union(_changedViews).Where(matches))
                Return result
            End Using
        End Function

        Public Sub ClearChanges() Implements IViewsRepository.ClearChanges
            _changedViews.Clear()
            _deletedViews.Clear()
            _newViews.Clear()
        End Sub

        Public Sub SaveChanges() Implements IViewsRepository.SaveChanges
            Using dbContext = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps one connection open for every query and
                ' the final commit, until the context is disposed.
                dbContext.Database.Connection.Open()
                SaveChanges(dbContext)
                dbContext.SaveChanges()
                ' The sets are cleared only after the commit returns. If dbContext.SaveChanges
                ' throws, the pending work is kept for another attempt.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' This overload neither commits nor clears, so a caller that supplies its own context must
        ''' call context.SaveChanges and then ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(ByVal context As Entities)
            If _changedViews.Count > 0 Then SaveChangedViews(context)
            If _deletedViews.Count > 0 Then SaveDeletedViews(context)
            If _newViews.Count > 0 Then SaveNewViews(context)
        End Sub

        Private Sub SaveChangedViews(ByVal context As Entities)
            Dim applicantUids = _changedViews.Select(Function(x) x.ViewUID)
            ' Every row to update is loaded in one query, keyed by id. A changed view with no
            ' stored row is skipped in the loop below.
            Dim views = context.AnsichtenSet.Where(Function(x) applicantUids.Contains(x.AnsichtUID)).ToDictionary(Function(x) x.AnsichtUID, Function(x) x)
            Dim ansicht As Ansichten = Nothing
            For Each changedApplicant In _changedViews
                If views.TryGetValue(changedApplicant.ViewUID, ansicht) Then
                    ansicht.AbteilungUID = changedApplicant.DepartmentUID
                    ansicht.AnsichtsOptionen = changedApplicant.ViewData
                    ansicht.AnsichtUID = changedApplicant.ViewUID
                    ansicht.BeschäftigungUID = changedApplicant.EmploymentUID
                    ansicht.BetriebUID = changedApplicant.BusinessUID
                    ansicht.Bezeichnung = changedApplicant.Name
                    ansicht.Farbe = changedApplicant.Color
                    ansicht.Kürzel = changedApplicant.Shortname
                    ansicht.Serialisierung = changedApplicant.SerializationType
                    ansicht.SortId = changedApplicant.SortId
                    ansicht.Typ = changedApplicant.Type
                End If
            Next
        End Sub

        Private Sub SaveDeletedViews(ByVal context As Entities)
            ' The rows are loaded before removal. Ids that have no stored row are simply ignored.
            context.AnsichtenSet.RemoveRange(context.AnsichtenSet.Where(Function(x) _deletedViews.Contains(x.AnsichtUID)).ToList())
        End Sub

        Private Sub SaveNewViews(ByVal context As Entities)
            ' The Select is deferred and is enumerated by AddRange, which creates one entity for
            ' each pending new view.
            Dim newEntities = _newViews.Select(Function(x) New Ansichten With {
                            .AbteilungUID = x.DepartmentUID,
                            .AnsichtsOptionen = x.ViewData,
                            .AnsichtUID = x.ViewUID,
                            .BeschäftigungUID = x.EmploymentUID,
                            .BetriebUID = x.BusinessUID,
                            .Bezeichnung = x.Name,
                            .Farbe = x.Color,
                            .Kürzel = x.Shortname,
                            .Serialisierung = x.SerializationType,
                            .SortId = x.SortId,
                            .Typ = x.Type})
            context.AnsichtenSet.AddRange(newEntities)
        End Sub

    End Class
End Namespace
