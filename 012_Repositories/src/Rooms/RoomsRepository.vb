' Keeps an in-memory change set of rooms (added, changed and deleted) on top of the database table
' and merges it into every read. Reads open a fresh context from the factory, project rows into
' Room objects, then fill in category and group names, colors and short names with one lookup
' query per kind. Changed and deleted ids are kept out of the database query, and the local
' changed and new rooms are appended after the database rows. SaveChanges writes the three sets
' into a context supplied by the caller and does not itself call SaveChanges on it; ClearChanges
' empties the sets.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.Rooms

Namespace Rooms
<RepositoryComponent>
Public Class RoomsRepository
    Implements IRoomsRepository
    Implements IDataComponent

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Changed and new rooms are held as objects so reads can return their current local values,
    ''' while deletions only need the id.
    ''' </summary>
    Private _changedRooms As New HashSet(Of Room)
    Private _deletedRooms As New HashSet(Of Guid)
    Private _newRooms As New HashSet(Of Room)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

        _contextFactory = contextFactory
    End Sub

#Region "Methods"
    ''' <summary>
    ''' Null is ignored, and adding the same room twice leaves one entry because the set keeps only
    ''' one.
    ''' </summary>
    Public Sub Add(room As Room) Implements IRoomsRepository.Add
        If room Is Nothing Then Return
        _newRooms.Add(room)
    End Sub

    ''' <summary>
    ''' A room that was only added locally is simply dropped from the new set, so nothing reaches
    ''' the database; otherwise its id is queued for deletion.
    ''' </summary>
    Public Sub Delete(room As Room) Implements IRoomsRepository.Delete
        If room Is Nothing OrElse _deletedRooms.Contains(room.Id) Then Return
        If _newRooms.Contains(room) Then
            _newRooms.Remove(room)
        Else
            _deletedRooms.Add(room.Id)
        End If
        ' Removing it from the changed set keeps SaveChangedRooms from updating a row that is
        ' about to be removed, so the changed and deleted sets never share a room.
        _changedRooms.Remove(room)
    End Sub

    Public Sub MarkAsChanged(room As Room) Implements IRoomsRepository.MarkAsChanged
        ' New rooms are skipped because SaveNewRooms writes their current values anyway, and
        ' deleted rooms are skipped so they do not reappear in reads.
        If room Is Nothing OrElse _newRooms.Contains(room) OrElse _deletedRooms.Contains(room.Id) Then Return
        _changedRooms.Add(room)
    End Sub

#Region "Abrufen"
    Public Function GetBusinessRooms(businessId As Guid) As IList(Of Room) Implements IRoomsRepository.GetBusinessRooms
        ' Changed rooms are excluded here because AddLocalRooms returns their local version
        ' instead of the stored one.
        Dim deletedOrChangedRooms = _changedRooms.Select(Function(x) x.Id).Union(_deletedRooms)
        ' Unlike the overload for several businesses, this one applies no validity-date filter.
        Dim rooms = GetDbRooms(Function(x) x.BetriebUID = businessId AndAlso Not deletedOrChangedRooms.Contains(x.RaumUID))

        AddLocalRooms(rooms, Function(r) r.BusinessId = businessId)

        Return rooms
    End Function

    Public Function GetBusinessRooms(businessIds As IEnumerable(Of Guid)) As IList(Of Room) Implements IRoomsRepository.GetBusinessRooms
        ' A null or empty list means all businesses, but in both cases only rooms valid today are
        ' read. For example, a row with no start date and an end date of yesterday is left out.
        Dim returnValidOnly = (businessIds IsNot Nothing AndAlso businessIds.Count > 0)
        If Not returnValidOnly Then
            ' Replacing the list with an empty array keeps the collection captured by the query
            ' lambdas non-null.
            businessIds = New Guid() {}
        End If
        Dim validUntil = Date.Today
        Dim deletedOrChangedRooms = _changedRooms.Select(Function(x) x.Id).Union(_deletedRooms)
        Dim rooms = GetDbRooms(Function(x) (Not returnValidOnly OrElse (returnValidOnly AndAlso businessIds.Contains(x.BetriebUID))) AndAlso Not deletedOrChangedRooms.Contains(x.RaumUID) AndAlso ((x.GültigAb Is Nothing OrElse x.GültigAb <= validUntil) AndAlso (x.GültigBis Is Nothing OrElse x.GültigBis >= validUntil)))

        ' Local rooms are filtered by business only, so a changed or new room outside today's
        ' validity range is still returned.
        AddLocalRooms(rooms, Function(r) (Not returnValidOnly OrElse (returnValidOnly AndAlso businessIds.Contains(r.BusinessId))))

        Return rooms
    End Function

    Private Function GetDbRooms(query As Expression(Of Func(Of Räume, Boolean))) As List(Of Room)
        Dim result As List(Of Room)
        ' The context is disposed once projection and lookups finish, so the returned rooms are
        ' plain objects that no context tracks.
        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            result = GetDbRooms(context, query)
        End Using

        Return result
    End Function

    Private Function GetDbRooms(context As Entities, query As Expression(Of Func(Of Räume, Boolean))) As List(Of Room)
        ' The projection runs in the database, and BusinessName is read through the business
        ' navigation in the same query.
        Dim rooms = context.RäumeSet.Where(query).Select(Function(room) New Room() With
           {
            .BusinessName = room.FST_Betriebe.Bezeichnung,
            .BusinessId = room.BetriebUID,
            .CategoryId = room.KategorieUID,
            .Color = room.Farbe,
            .GroupId = room.GruppeUID,
            .Id = room.RaumUID,
            .Name = room.Bezeichnung,
            .Shortname = room.Kürzel,
            .SortId = room.SortId,
            .TypeId = room.TypUID,
            .ValidFrom = room.GültigAb,
            .ValidUntil = room.GültigBis
           }).ToList()

        AddRoomData(context, rooms)

        Return rooms
    End Function

    Private Sub AddRoomData(context As Entities, rooms As IList(Of Room))
        ' With no rooms there is nothing to look up, so no category or group query is sent.
        If rooms Is Nothing OrElse rooms.Count = 0 Then Return

        Dim categoryIds As New HashSet(Of Guid)
        Dim groupIds As New HashSet(Of Guid)
        Dim categoryRooms As New List(Of Room)
        Dim groupRooms As New List(Of Room)

        For Each room In rooms
            If room.CategoryId.HasValue Then
                categoryIds.Add(room.CategoryId.Value)
                categoryRooms.Add(room)
            End If
            If room.GroupId.HasValue Then
                groupIds.Add(room.GroupId.Value)
                groupRooms.Add(room)
            End If
        Next

        SetCategories(context, categoryIds, categoryRooms)
        SetGroups(context, groupIds, groupRooms)
    End Sub

    Private Sub SetCategories(context As Entities, categoryIds As IEnumerable(Of Guid), rooms As IEnumerable(Of Room))
        If rooms Is Nothing OrElse rooms.Count = 0 Then Return
        Dim dbCategories = (From cat In context.KategorienSet
                           Where categoryIds.Contains(cat.KategorieUID)
                           Select New With {cat.KategorieUID, cat.Bezeichnung, cat.Kürzel, cat.Farbe}).ToDictionary(Function(x) x.KategorieUID, Function(x) x)

        For Each room In rooms
            ' Every room in this list has a category id, but if that id matches no row, the
            ' dictionary indexer throws.
            Dim category = dbCategories(room.CategoryId.Value)
            room.CategoryColor = category.Farbe
            room.CategoryName = category.Bezeichnung
            room.CategoryShortname = category.Kürzel
        Next
    End Sub

    Private Sub SetGroups(context As Entities, groupIds As IEnumerable(Of Guid), rooms As IEnumerable(Of Room))
        If rooms Is Nothing OrElse rooms.Count = 0 Then Return
        Dim dbGroups = (From grp In context.GruppenSet
                           Where groupIds.Contains(grp.GruppeUID)
                           Select New With {grp.GruppeUID, grp.Bezeichnung, grp.Kürzel, grp.Farbe}).ToDictionary(Function(x) x.GruppeUID, Function(x) x)

        For Each room In rooms
            Dim group = dbGroups(room.GroupId.Value)
            room.GroupColor = group.Farbe
            room.GroupName = group.Bezeichnung
            room.GroupShortname = group.Kürzel
        Next
    End Sub

    Private Sub AddLocalRooms(rooms As List(Of Room), query As Func(Of Room, Boolean))
        ' The result order is database rows first, then changed rooms, then new rooms.
        If _changedRooms.Count <> 0 OrElse _newRooms.Count <> 0 Then
            rooms.AddRange(_changedRooms.Where(query))
            rooms.AddRange(_newRooms.Where(query))
        End If
    End Sub
#End Region
#End Region

#Region "Save/Load"
    Public Sub ClearChanges() Implements IRoomsRepository.ClearChanges, IRepository.ClearChanges
        _changedRooms.Clear()
        _deletedRooms.Clear()
        _newRooms.Clear()
    End Sub

    Public Sub SaveChanges() Implements IRepository.SaveChanges
    End Sub

    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
        SaveChanges(context.EntitiesContext)
    End Sub

    ''' <summary>
    ''' Updates run first, then deletes, then inserts. Because Delete and MarkAsChanged keep the
    ''' sets apart, no id is both updated and removed.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedRooms.Count > 0 Then
            SaveChangedRooms(context)
        End If
        If _deletedRooms.Count > 0 Then
            SaveDeletedRooms(context)
        End If
        If _newRooms.Count > 0 Then
            SaveNewRooms(context)
        End If
    End Sub

    Private Sub SaveChangedRooms(context As Entities)
        Dim changedRooms = _changedRooms.Select(Function(x) x.Id)
        ' A single query loads every tracked row. A changed room whose row no longer exists fails
        ' TryGetValue and is skipped.
        Dim localRooms = context.RäumeSet.Where(Function(x) changedRooms.Contains(x.RaumUID)).ToDictionary(Function(x) x.RaumUID, Function(x) x)

        Dim localRoom As Räume = Nothing
        For Each changedRoom In _changedRooms
            If localRooms.TryGetValue(changedRoom.Id, localRoom) Then
                localRoom.BetriebUID = changedRoom.BusinessId
                localRoom.Bezeichnung = changedRoom.Name
                localRoom.Farbe = changedRoom.Color
                localRoom.GruppeUID = changedRoom.GroupId
                localRoom.GültigAb = changedRoom.ValidFrom
                localRoom.GültigBis = changedRoom.ValidUntil
                localRoom.KategorieUID = changedRoom.CategoryId
                localRoom.Kürzel = changedRoom.Shortname
                localRoom.SortId = changedRoom.SortId
                localRoom.TypUID = changedRoom.TypeId
            End If
        Next
    End Sub

    Private Sub SaveDeletedRooms(context As Entities)
        ' The matching rows are loaded and then removed, so ids with no stored row have no effect.
        context.RäumeSet.RemoveRange(context.RäumeSet.Where(Function(x) _deletedRooms.Contains(x.RaumUID)).ToList())
    End Sub

    Private Sub SaveNewRooms(context As Entities)
        ' The Select is deferred and is enumerated once by AddRange. Each new entity takes the
        ' room's own Id as its key.
        Dim newRooms = _newRooms.Select(Function(room) New Räume() With
           {
            .BetriebUID = room.BusinessId,
            .Bezeichnung = room.Name,
            .Farbe = room.Color,
            .GruppeUID = room.GroupId,
            .GültigAb = room.ValidFrom,
            .GültigBis = room.ValidUntil,
            .KategorieUID = room.CategoryId,
            .Kürzel = room.Shortname,
            .RaumUID = room.Id,
            .SortId = room.SortId,
            .TypUID = room.TypeId
           })

        context.RäumeSet.AddRange(newRooms)
    End Sub
#End Region
End Class
End Namespace
