' Keeps unsaved additions, edits and deletions of person properties in memory and writes them to
' the FST_Properties table. Add, MarkAsChanged and Delete only fill the three pending sets.
' GetPersonProperties merges these sets over the stored rows, so readers see the unsaved state.
' SaveChanges(context) applies the pending work to a context the caller supplies without
' committing it, which lets a unit of work combine several repositories. The parameterless
' SaveChanges commits in its own context and then clears the sets.
Imports System.Data.Entity
Imports Models
Imports Models.Employees
Imports Lorvator.DataModels.HumanResources

Public Class PersonPropertyRepository : Implements IPersonPropertyRepository

    Private _contextFactory As Func(Of Entities)
    Private _changed As New HashSet(Of PersonProperty)
    ''' <summary>
    ''' Deletions are held as keys only, since no other data is needed to remove a stored row.
    ''' </summary>
    Private _deleted As New HashSet(Of Guid)
    Private _added As New HashSet(Of PersonProperty)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub


    Public Sub Add(personProperty As PersonProperty) Implements IPersonPropertyRepository.Add
        If personProperty IsNot Nothing AndAlso Not _added.Contains(personProperty) Then
            _added.Add(personProperty)
        End If
    End Sub

    ''' <summary>
    ''' An item that was added but never saved is simply dropped, so nothing reaches the database.
    ''' Any other item has its key queued for deletion. In both cases a pending edit is discarded so
    ''' that no update is sent for the removed row.
    ''' </summary>
    Public Sub Delete(personProperty As PersonProperty) Implements IPersonPropertyRepository.Delete
        If personProperty IsNot Nothing Then
            If _added.Contains(personProperty) Then
                _added.Remove(personProperty)
            Else
                _deleted.Add(personProperty.PropertyUID)
            End If
            _changed.Remove(personProperty)
        End If
    End Sub

    Public Sub MarkAsChanged(personProperty As PersonProperty) Implements IPersonPropertyRepository.MarkAsChanged
        If personProperty IsNot Nothing AndAlso Not _changed.Contains(personProperty) Then
            _changed.Add(personProperty)
        End If
    End Sub

    ''' <summary>
    ''' The properties with their category and group names, the unsaved ones in place of their
    ''' stored rows.
    ''' </summary>
    Public Function GetPersonProperties() As IEnumerable(Of PersonProperty) Implements IPersonPropertyRepository.GetPersonProperties
        Using context = _contextFactory()
            context.SetAsReadOnly()
            ' Changed and deleted keys are hidden from the stored rows. Deleted ones then
            ' disappear, and changed ones are replaced by their in-memory versions below.
            Dim pending = _changed.Select(Function(x) x.PropertyUID).Union(_deleted).ToList()
            ' Group Join with DefaultIfEmpty makes these left joins, so a property with no
            ' category or group is still returned, with a null CategoryName or GroupName.
            Dim result = (From p In context.FST_PropertiesSet
                          Where Not pending.Contains(p.PropertyUID)
                          Group Join c In context.FST_PropertyKategorienSet On p.PropertyKategorieUID Equals c.PropertyKategorieUID Into categories = Group
                          From category In categories.DefaultIfEmpty()
                          Group Join g In context.FST_PropertyGruppenSet On p.PropertyGruppeUID Equals g.PropertyGruppeUID Into groups = Group
                          From grp In groups.DefaultIfEmpty()
                          Select New PersonProperty With {.PropertyUID = p.PropertyUID, .Name = p.Bezeichnung, .ShortName = p.Kürzel, .SortId = p.SortId,
                              .Color = p.Farbe, .Icon = p.Icon, .CategoryUID = p.PropertyKategorieUID, .CategoryName = category.Bezeichnung,
                              .GroupUID = p.PropertyGruppeUID, .GroupName = grp.Bezeichnung}).ToList()
            ' Union removes an item that is both added and marked changed, so it appears only
            ' once. Pending items follow the stored rows and are not sorted.
            result.AddRange(_changed.Union(_added))
            Return result
        End Using
    End Function

    Public Sub ClearChanges() Implements IPersonPropertyRepository.ClearChanges
        _changed.Clear()
        _deleted.Clear()
        _added.Clear()
    End Sub

    Public Sub SaveChanges() Implements IPersonPropertyRepository.SaveChanges
        Using cnt = _contextFactory.Invoke
            cnt.Database.Connection.Open()
            SaveChanges(cnt)
            cnt.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Edits, deletions and insertions are applied in that order. Nothing is committed here; the
    ''' caller must call SaveChanges on the context afterwards.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changed.Count > 0 Then SaveChangedPersonProperty(context)
        If _deleted.Count > 0 Then SaveDeletedPersonProperty(context)
        If _added.Count > 0 Then SaveNewPersonProperty(context)
    End Sub


    Private Sub SaveChangedPersonProperty(context As Entities)
        Dim guids = _changed.Select(Function(x) x.PropertyUID)
        ' guids is evaluated lazily and is turned into a single key-list query when ToDictionary
        ' runs.
        Dim props = context.FST_PropertiesSet.Where(Function(x) guids.Contains(x.PropertyUID)).ToDictionary(Function(x) x.PropertyUID, Function(x) x)
        Dim entity As FST_Properties = Nothing
        For Each propertyUser In _changed
            ' A changed item with no stored row, such as one that is still only added, is skipped.
            ' The loaded entities are tracked, so these assignments are saved on commit.
            If props.TryGetValue(propertyUser.PropertyUID, entity) Then
                entity.PropertyKategorieUID = propertyUser.CategoryUID
                entity.Farbe = propertyUser.Color
                entity.PropertyGruppeUID = propertyUser.GroupUID
                entity.Icon = propertyUser.Icon
                entity.Bezeichnung = propertyUser.Name
                entity.Kürzel = propertyUser.ShortName
                entity.SortId = propertyUser.SortId
            End If
        Next
    End Sub

    Private Sub SaveDeletedPersonProperty(context As Entities)
        ' Key-only stub entities are attached in the Deleted state, so the rows are removed
        ' without being loaded first. If a key has no row, the commit fails because no rows are
        ' affected.
        Dim deletedIDs As List(Of FST_Properties) = _deleted.Select(Function(d) New FST_Properties With {.PropertyUID = d}).ToList
        For Each id As FST_Properties In deletedIDs
            context.Entry(id).State = EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewPersonProperty(context As Entities)
        Dim newProperties = _added.Select(Function(p) New FST_Properties With {.PropertyUID = p.PropertyUID,
                                                                                .PropertyKategorieUID = p.CategoryUID,
                                                                                .Farbe = p.Color,
                                                                                .PropertyGruppeUID = p.GroupUID,
                                                                                .Icon = p.Icon,
                                                                                .Bezeichnung = p.Name,
                                                                                .Kürzel = p.ShortName,
                                                                                .SortId = p.SortId})
        context.FST_PropertiesSet.AddRange(newProperties)
    End Sub
End Class
