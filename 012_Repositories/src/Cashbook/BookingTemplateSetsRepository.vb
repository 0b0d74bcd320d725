' Keeps booking template sets in memory as pending additions, changes and deletions, and writes
' them to the database only when SaveChanges runs. GetSets merges database rows with these pending
' edits, so callers see their unsaved work. Add, MarkAsChanged and Delete only record intent in
' three collections. SaveChanges turns that intent into entity updates, removals and inserts in
' one context, commits them together, and then clears the pending state.
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Cashbook
Imports Models.Repositories

Namespace Cashbook
Public Class BookingTemplateSetsRepository
    Implements IBookingTemplateSetsRepository

    ''' <summary>
    ''' A fresh context is created for each read or save, so no entity tracking outlives a single
    ''' call.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Private _changedSets As New HashSet(Of BookingTemplateSet)
    ''' <summary>
    ''' Only the UID is kept for deletions, because removal needs nothing else from the set.
    ''' </summary>
    Private _deletedSets As New HashSet(Of Guid)
    Private _newSets As New HashSet(Of BookingTemplateSet)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    ''' <summary>
    ''' Zum Anlegen neuer Daten.
    ''' </summary>
    ''' <param name="set"></param>
    Public Sub Add([set] As BookingTemplateSet) Implements IBookingTemplateSetsRepository.Add
        ' Null is ignored, and a set already pending as new is not added twice.
        If [set] IsNot Nothing AndAlso Not _newSets.Contains([set]) Then
            _newSets.Add([set])
        End If
    End Sub

    ''' <summary>
    ''' Zum Löschen von Set
    ''' </summary>
    ''' <param name="set"></param>
    Public Sub Delete([set] As BookingTemplateSet) Implements IBookingTemplateSetsRepository.Delete
        If [set] IsNot Nothing Then
            ' A set that was never saved only needs to be forgotten, so no database delete is
            ' queued for it.
            If _newSets.Contains([set]) Then
                _newSets.Remove([set])
            Else
                _deletedSets.Add([set].SetUID)
            End If

            ' Dropping it from the changed sets stops SaveChangedSets from updating a row that is
            ' about to be removed.
            _changedSets.Remove([set])
        End If
    End Sub

    ''' <summary>
    ''' Zum Ändern von Set
    ''' </summary>
    ''' <param name="set"></param>
    Public Sub MarkAsChanged([set] As BookingTemplateSet) Implements IBookingTemplateSetsRepository.MarkAsChanged
        If [set] IsNot Nothing AndAlso Not _changedSets.Contains([set]) Then
            _changedSets.Add([set])
        End If
    End Sub


    Public Function GetSets(query As IQuery(Of BookingTemplateSet)) As IEnumerable(Of BookingTemplateSet) Implements IBookingTemplateSetsRepository.GetSets
        ' A missing query yields an empty result rather than every set.
        If query Is Nothing Then Return {}

        Using context = _contextFactory()
            context.SetAsReadOnly()
            Dim filter = query.AsExpression()

            ' Database rows for changed or deleted sets are hidden, so the in-memory version
            ' replaces or removes them. Example: changed {A}, deleted {B}, new {C} returns every
            ' database row except A and B, then A and C if they match the filter.
            Dim excluded = _changedSets.Select(Function(y) y.SetUID).Union(_deletedSets)

            Dim fromDatabase = (From x In GetSets(context)
                                Where Not excluded.Contains(x.SetUID)).Where(filter).ToList()

            ' AsQueryable lets the same filter expression run over the pending in-memory sets.
            Dim filtered = _changedSets.Union(_newSets).Where(Function(x) Not _deletedSets.Contains(x.SetUID)).AsQueryable().Where(filter)

            fromDatabase.AddRange(filtered)

            Return fromDatabase
        End Using
    End Function

    Private Function GetSets(context As Entities) As IQueryable(Of BookingTemplateSet)
        Return context.BuchungsvorlagenSet.Select(Function(x) New BookingTemplateSet With {
            .Color = x.Farbe,
            .IsDeleted = x.Storno,
            .MoneyAccountUID = x.GeldkontoUID,
            .Name = x.Bezeichnung,
            .Note = x.Notiz,
            .SetUID = x.BuchungsvorlageUID,
            .Shortname = x.Kürzel,
            .SortId = x.SortId,
            .Visibility = x.Sichtbarkeitslevel
        })
    End Function

    Public Sub ClearChanges() Implements IBookingTemplateSetsRepository.ClearChanges
        _changedSets.Clear()
        _deletedSets.Clear()
        _newSets.Clear()
    End Sub

    Public Sub SaveChanges() Implements IBookingTemplateSetsRepository.SaveChanges
        ' With nothing pending, no context or connection is created.
        If (_changedSets.Count = 0 AndAlso _deletedSets.Count = 0 AndAlso _newSets.Count = 0) Then Return

        Using context = _contextFactory()
            ' The connection is opened explicitly, so the lookups in SaveChanges(context) and the
            ' final commit share one open connection.
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ' Pending state is cleared only after the commit returns; if it throws, the edits stay
            ' queued.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' A caller may pass its own context here, but must call context.SaveChanges itself, and this
    ''' path does not clear the pending collections.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedSets.Count > 0 Then
            ' Geänderte Sets in Datenbank übertragen.
            SaveChangedSets(context)
        End If

        If _deletedSets.Count > 0 Then
            ' Entfernt gelöscht werden.
            SaveDeletedSets(context)
        End If

        If _newSets.Count > 0 Then
            ' Neue Sets in die Datenbank übertragen.
            SaveNewSets(context)
        End If
    End Sub

    Private Sub SaveChangedSets(context As Entities)
        Dim uids = (From x In _changedSets
                    Select x.SetUID)

        Dim sets = (From x In context.BuchungsvorlagenSet
                    Where uids.Contains(x.BuchungsvorlageUID)).
            ToDictionary(Function(x) x.BuchungsvorlageUID, Function(x) x)

        Dim entity As Buchungsvorlagen = Nothing

        For Each [set] In _changedSets
            ' A changed set with no matching database row is skipped without error.
            If sets.TryGetValue([set].SetUID, entity) Then
                entity.Bezeichnung = [set].Name
                entity.Farbe = [set].Color
                entity.GeldkontoUID = [set].MoneyAccountUID
                entity.Kürzel = [set].Shortname
                entity.Notiz = [set].Note
                entity.Sichtbarkeitslevel = [set].Visibility
                entity.SortId = [set].SortId
                entity.Storno = [set].IsDeleted
            End If

        Next
    End Sub

    Private Sub SaveDeletedSets(context As Entities)
        ' Matching rows are loaded first and then marked for removal; UIDs with no row match
        ' nothing.
        context.BuchungsvorlagenSet.RemoveRange(
            (From x In context.BuchungsvorlagenSet
             Where _deletedSets.Contains(x.BuchungsvorlageUID)).ToList)
    End Sub

    Private Sub SaveNewSets(context As Entities)
        ' This projection is lazy and is only enumerated when AddRange consumes it.
        Dim entities = From x In _newSets
                       Select New Buchungsvorlagen With {
                           .Bezeichnung = x.Name,
                           .BuchungsvorlageUID = x.SetUID,
                           .Farbe = x.Color,
                           .GeldkontoUID = x.MoneyAccountUID,
                           .Kürzel = x.Shortname,
                           .Notiz = x.Note,
                           .Sichtbarkeitslevel = x.Visibility,
                           .SortId = x.SortId,
                           .Storno = x.IsDeleted
                       }

        context.BuchungsvorlagenSet.AddRange(entities)
    End Sub
End Class
End Namespace
