' Keeps pending additions, edits and deletions of visibility records in memory and merges them
' into reads and writes against the HumanResources data context. Reads open a short-lived
' read-only context from the factory, load database rows joined to their factory and department,
' drop rows whose UID is pending as changed or deleted, and append in-memory new and changed
' objects that match the same filter. SaveChanges only stages updates, removals and inserts on a
' caller-supplied context. The pending sets stay filled until ClearChanges is called.
Imports System.Linq.Expressions

Namespace Common
Public Class VisibilitiesRepository
    Implements Models.Common.IVisibilitiesRepository

    ''' <summary>
    ''' Invoked once per read, and each context it returns is disposed when that read ends.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    ''' <summary>
    ''' Initialisiert eine neue Instanz der Klasse Repositories.Common.VisibilitiesRepository
    ''' </summary>
    ''' <param name="contextFactory">Eine Funktion, welche jedesmal einen neuen Datenkontext liefert</param>
    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If (contextFactory Is Nothing) Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' New and changed objects are tracked as instances under the set's equality for Visibility,
    ''' while deletions are tracked only by VisibilityUID.
    ''' </summary>
    Private ReadOnly _changed As New HashSet(Of Models.Common.Visibility)
    Private ReadOnly _deleted As New HashSet(Of Guid)
    Private ReadOnly _new As New HashSet(Of Models.Common.Visibility)

    Public Sub Add(visibility As Models.Common.Visibility) Implements Models.Common.IVisibilitiesRepository.Add
        If (visibility Is Nothing) Then Exit Sub
        _new.Add(visibility)
    End Sub

    Public Sub AddRange(visibilities As IEnumerable(Of Models.Common.Visibility)) Implements Models.Common.IVisibilitiesRepository.AddRange
        If (visibilities Is Nothing) Then Exit Sub
        For Each visibility In visibilities
            Add(visibility)
        Next
    End Sub

    ''' <summary>
    ''' Deleting an object that is still only pending as new just drops it from the inserts, because
    ''' no database row exists to remove. Any pending edit for it is discarded as well. A repeated
    ''' delete of the same UID does nothing.
    ''' </summary>
    Public Sub Delete(visibility As Models.Common.Visibility) Implements Models.Common.IVisibilitiesRepository.Delete
        If (visibility Is Nothing) Then Exit Sub
        If (_deleted.Contains(visibility.VisibilityUID)) Then Exit Sub

        If (_new.Contains(visibility)) Then
            _new.Remove(visibility)
        Else
            _deleted.Add(visibility.VisibilityUID)
        End If
        _changed.Remove(visibility)
    End Sub

    ''' <summary>
    ''' Pending new objects are skipped, since they are inserted with their current values anyway.
    ''' </summary>
    Public Sub MarkAsChanged(visibility As Models.Common.Visibility) Implements Models.Common.IVisibilitiesRepository.MarkAsChanged
        If (visibility Is Nothing) Then Exit Sub
        If (_new.Contains(visibility)) Then Exit Sub
        ' Deleted items stay deleted, so they are never queued for an update.
        If (_deleted.Contains(visibility.VisibilityUID)) Then Exit Sub

        _changed.Add(visibility)
    End Sub

    Function GetVisibilities(linkType As HumanResourcesEnums.SichtbarkeitLinkTypen, linkUID As Guid) As IList(Of Models.Common.Visibility) Implements Models.Common.IVisibilitiesRepository.GetVisibilities
        Return GetVisibilities(Function(x) x.LinkType = linkType AndAlso x.ObjectUID = linkUID)
    End Function

    ''' <summary>
    ''' The query runs both in the database and in memory against the pending objects, so it must be
    ''' translatable by the data provider.
    ''' </summary>
    Private Function GetVisibilities(query As Expression(Of Func(Of Models.Common.Visibility, Boolean))) As List(Of Models.Common.Visibility)
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            Return GetVisibilitiesWithChache(context, query)
        End Using
    End Function

    ''' <summary>
    ''' The result is the database view overlaid with pending edits. For example, if UID A is marked
    ''' as changed, the database row for A is excluded and the in-memory A is added only if it still
    ''' matches the query. A deleted UID is excluded from the database part and has already been
    ''' removed from the pending sets.
    ''' </summary>
    Private Function GetVisibilitiesWithChache(context As Lorvator.DataModels.HumanResources.Entities, query As Expression(Of Func(Of Models.Common.Visibility, Boolean))) As List(Of Models.Common.Visibility)
        Dim excludedUIDs = _changed.Select(Function(s) s.VisibilityUID).Union(_deleted)
        Dim excludeFilter As Expression(Of Func(Of Models.Common.Visibility, Boolean)) = Function(s) Not excludedUIDs.Contains(s.VisibilityUID)
        Dim changedMatches = GetVisibilities(context).Where(ExpressionExtensions.AndAlso(excludeFilter, query)).ToList()
        ' Objects present in both sets appear once because of the union.
        Dim newMatches = _new.Union(_changed).AsQueryable().Where(query)
        changedMatches.AddRange(newMatches)
        Return changedMatches
    End Function

    ''' <summary>
    ''' Liefert alle Datenobjekte vom Typ Models.Common.Visibility als IQueryable
    ''' </summary>
    Private Function GetVisibilities(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of Models.Common.Visibility)
        ' Both joins are inner joins, so a visibility row whose factory or department has no match
        ' is not returned.
        Return context.SichtbarkeitenSet.Join(context.FST_BetriebeSet, Function(vis) vis.BetriebUID,
                                                                       Function(bus) bus.BetriebUID,
                                                                       Function(vis, bus) New With {vis, bus}) _
                                        .Join(context.FST_AbteilungenSet, Function(x) x.vis.AbteilungUID,
                                                                          Function(dep) dep.AbteilungUID,
                                                                          Function(x, dep) New Models.Common.Visibility With {
                                                                              .DepartmentColor = dep.Farbe,
                                                                              .DepartmentName = dep.Bezeichnung,
                                                                              .DepartmentUID = dep.AbteilungUID,
                                                                              .FactoryColor = x.bus.Farbe,
                                                                              .FactoryName = x.bus.Bezeichnung,
                                                                              .FactoryUID = x.bus.BetriebUID,
                                                                              .LinkType = x.vis.LinkTyp,
                                                                              .ObjectUID = x.vis.LinkUID,
                                                                              .VisibilityUID = x.vis.SichtbarkeitUID
                                                                          })
    End Function

    Public Sub ClearChanges() Implements Models.Common.IVisibilitiesRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _new.Clear()
    End Sub

    ''' <summary>
    ''' Changes are only applied to the given context and not committed here. The caller must save
    ''' that context and then call ClearChanges, or the same changes will be applied again next
    ''' time.
    ''' </summary>
    Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
        If (_changed.Count > 0) Then SaveChanged(context)
        If (_deleted.Count > 0) Then SaveDeleted(context)
        If (_new.Count > 0) Then SaveNew(context)
    End Sub

    Private Sub SaveChanged(context As Lorvator.DataModels.HumanResources.Entities)
        Dim changedUIDs = _changed.Select(Function(x) x.VisibilityUID)
        ' Loads only the rows whose UIDs are pending, keyed by UID for lookup in the loop.
        Dim changedVisibilities = context.SichtbarkeitenSet.Where(Function(x) changedUIDs.Contains(x.SichtbarkeitUID)).ToDictionary(Function(x) x.SichtbarkeitUID, Function(x) x)
        Dim visibility As Lorvator.DataModels.HumanResources.Sichtbarkeiten = Nothing
        For Each changedVisibility In _changed
            ' Edited objects with no matching database row are skipped silently.
            If (Not changedVisibilities.TryGetValue(changedVisibility.VisibilityUID, visibility)) Then Continue For
            visibility.AbteilungUID = changedVisibility.DepartmentUID
            visibility.BetriebUID = changedVisibility.FactoryUID
            visibility.LinkTyp = changedVisibility.LinkType
            visibility.LinkUID = changedVisibility.ObjectUID
        Next
    End Sub

    Private Sub SaveDeleted(context As Lorvator.DataModels.HumanResources.Entities)
        ' The rows are loaded before removal, so UIDs that have no database row are simply
        ' ignored.
        context.SichtbarkeitenSet.RemoveRange(context.SichtbarkeitenSet.Where(Function(x) _deleted.Contains(x.SichtbarkeitUID)).ToList())
    End Sub

    Private Sub SaveNew(context As Lorvator.DataModels.HumanResources.Entities)
        ' The projection is lazy and is enumerated when AddRange runs. Each new row keeps the
        ' object's own VisibilityUID as its key.
        Dim newVisibilities = _new.Select(Function(vis) New Lorvator.DataModels.HumanResources.Sichtbarkeiten() With {
            .AbteilungUID = vis.DepartmentUID,
            .BetriebUID = vis.FactoryUID,
            .LinkTyp = vis.LinkType,
            .LinkUID = vis.ObjectUID,
            .SichtbarkeitUID = vis.VisibilityUID
        })
        context.SichtbarkeitenSet.AddRange(newVisibilities)
    End Sub
End Class
End Namespace
