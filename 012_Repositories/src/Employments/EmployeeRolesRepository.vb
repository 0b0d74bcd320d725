' Keeps an in-memory changeset of employee roles (added, changed, deleted) and merges it with the
' stored FST_Mitarbeiterrollen rows on every read. Each read or save creates a fresh context from
' the factory and disposes it afterwards. GetItem prefers pending items over stored ones, and
' GetItems swaps stored rows for their pending versions. SaveChanges applies updates, then
' deletions, then inserts, and commits. It clears the three sets only after the commit succeeds,
' so a failed save leaves the changeset in place.
Imports System.Data.Entity
Imports Models
Imports Models.Employments
Imports Models.Repositories
Imports Lorvator.DataModels.HumanResources

Namespace Employments
    Partial Public Class EmployeeRolesRepository
        Implements IGenericRepository(Of EmployeeRole)

#Region "Fields"
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Changed and new roles are matched by EmployeeRole's own equality, while deletions are
        ''' kept by RoleUID so lookups by id can check them directly.
        ''' </summary>
        Private ReadOnly _changedRoles As New HashSet(Of EmployeeRole)
        Private ReadOnly _deletedRoles As New HashSet(Of Guid)
        Private ReadOnly _newRoles As New HashSet(Of EmployeeRole)
#End Region ' Fields

#Region "Constructor"
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub
#End Region ' Constructor

#Region "Methods"
        Public Sub Add(item As EmployeeRole) Implements IGenericRepository(Of EmployeeRole).Add
            ' Null and duplicate items are ignored silently.
            If item IsNot Nothing AndAlso Not _newRoles.Contains(item) Then _newRoles.Add(item)
        End Sub

        Public Sub Delete(item As EmployeeRole) Implements IGenericRepository(Of EmployeeRole).Delete
            If item IsNot Nothing AndAlso Not _deletedRoles.Contains(item.RoleUID) Then
                ' A role that was added and then deleted before saving is simply dropped from the
                ' new set. It never reaches the database, and its id is not recorded as deleted.
                If _newRoles.Contains(item) Then
                    _newRoles.Remove(item)
                Else
                    _deletedRoles.Add(item.RoleUID)
                End If
                ' Removing the role from the changed set keeps SaveChangedRoles from updating a
                ' row that is about to be removed.
                _changedRoles.Remove(item)
            End If
        End Sub

        Public Sub MarkAsChanged(item As EmployeeRole) Implements IGenericRepository(Of EmployeeRole).MarkAsChanged
            If item IsNot Nothing AndAlso Not _changedRoles.Contains(item) Then _changedRoles.Add(item)
        End Sub

        Public Function GetItem(id As Guid) As EmployeeRole Implements IGenericRepository(Of EmployeeRole).GetItem
            ' Try to get the item from the current changeset
            Dim result = _changedRoles.FirstOrDefault(Function(x As EmployeeRole) x.RoleUID = id)
            ' Try to get the item from the added items that have not yet been saved
            If result Is Nothing Then result = _newRoles.FirstOrDefault(Function(x As EmployeeRole) x.RoleUID = id)
            ' An id marked as deleted returns Nothing without querying the database, even though
            ' the row is still stored.
            If result Is Nothing AndAlso Not _deletedRoles.Contains(id) Then
                ' Get the item directly from the database.
                Using context = _contextFactory()

                    ' The projection lets FirstOrDefault run as a database query. The returned
                    ' item is not tracked once the context is disposed.
                    result = GetRoles(context).FirstOrDefault(Function(x As EmployeeRole) x.RoleUID = id)

                End Using
            End If
            Return result
        End Function

        Public Function GetItems(query As IQuery(Of EmployeeRole)) As IEnumerable(Of EmployeeRole) Implements IGenericRepository(Of EmployeeRole).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            ' Get all items directly from the database:
            Using context = _contextFactory()

                ' Fetch item data from database
                Dim changedRoles As IEnumerable(Of Guid) = _changedRoles.Select(Function(x) x.RoleUID).Union(_deletedRoles)

                ' Stored rows whose ids are changed or deleted are excluded, so pending versions
                ' replace them and deleted rows disappear. For example, with stored rows A, B and
                ' C, where A is changed, B is deleted and D is new, the database part yields only
                ' C. Then A and D are appended if they match the query.
                Dim result As List(Of EmployeeRole) = GetRoles(context) _
                    .Where(Function(x As EmployeeRole) Not changedRoles.Contains(x.RoleUID)) _
                    .Where(query.AsExpression) _
                    .ToList()
                ' Pending items are filtered with the same expression through AsQueryable. Results
                ' list stored rows first, then pending ones.
                result.AddRange(_changedRoles.Union(_newRoles).AsQueryable.Where(query.AsExpression))

                Return result
            End Using
        End Function

        ''' <summary>
        ''' Verwirft alle Änderungen.
        ''' </summary>
        Public Sub ClearChanges() Implements IGenericRepository(Of EmployeeRole).ClearChanges
            _changedRoles.Clear()
            _deletedRoles.Clear()
            _newRoles.Clear()
        End Sub


        Public Sub SaveChanges() Implements IGenericRepository(Of EmployeeRole).SaveChanges
            ' When nothing is pending, no context is created at all.
            If _changedRoles.Count > 0 OrElse _deletedRoles.Count > 0 OrElse _newRoles.Count > 0 Then
                Using context As Entities = _contextFactory()
                    ' Opening the connection explicitly keeps one connection for the lookups in
                    ' SaveChanges(context) and for the commit.
                    context.Database.Connection.Open()
                    SaveChanges(context)
                    context.SaveChanges()
                    ClearChanges()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Applies this changeset to a caller-supplied context without committing or clearing. The
        ''' caller must call context.SaveChanges and then ClearChanges itself.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedRoles.Count > 0 Then SaveChangedRoles(context)
            If _deletedRoles.Count > 0 Then SaveDeletedRoles(context)
            If _newRoles.Count > 0 Then SaveNewRoles(context)
        End Sub

        Private Sub SaveChangedRoles(context As Entities)
            Dim changedRoleIds = _changedRoles.Select(Function(x) x.RoleUID)
            ' Loads only the stored rows for the changed ids, keyed by RolleUID.
            Dim existingRoles = context.FST_MitarbeiterrollenSet.Where(Function(x) changedRoleIds.Contains(x.RolleUID)) _
                .ToDictionary(Function(x As FST_Mitarbeiterrollen) x.RolleUID, Function(x) x)
            Dim existingRole As FST_Mitarbeiterrollen = Nothing

            For Each role In _changedRoles
                ' A changed role with no stored row is skipped without an error.
                If existingRoles.TryGetValue(role.RoleUID, existingRole) Then
                    existingRole.Bezeichnung = role.Name
                    existingRole.Farbe = role.Color
                    existingRole.GruppeUID = role.GroupUID
                    existingRole.KategorieUID = role.CategoryUID
                    existingRole.Kürzel = role.Shortname
                    existingRole.SortId = role.SortId
                    existingRole.Storno = role.IsDeleted
                    existingRole.TypUID = role.TypeUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedRoles(context As Entities)
            ' Only rows found for the deleted ids are removed. Ids with no stored row are ignored.
            context.FST_MitarbeiterrollenSet.RemoveRange(context.FST_MitarbeiterrollenSet.Where(Function(x) _deletedRoles.Contains(x.RolleUID)).ToList())
        End Sub

        Private Sub SaveNewRoles(context As Entities)
            ' RoleUID is copied from the item, so the caller supplies the key of each new row.
            Dim newEntities = _newRoles.Select(Function(x) New FST_Mitarbeiterrollen() With {
                    .Bezeichnung = x.Name,
                    .Farbe = x.Color,
                    .GruppeUID = x.GroupUID,
                    .KategorieUID = x.CategoryUID,
                    .Kürzel = x.Shortname,
                    .RolleUID = x.RoleUID,
                    .SortId = x.SortId,
                    .Storno = x.IsDeleted,
                    .TypUID = x.TypeUID
                })
            context.FST_MitarbeiterrollenSet.AddRange(newEntities)
        End Sub

        ''' <summary>
        ''' The stored rows as EmployeeRole items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetRoles(context As Entities) As IQueryable(Of EmployeeRole)
            Return context.FST_MitarbeiterrollenSet.Select(Function(x) New EmployeeRole With {
                .Name = x.Bezeichnung,
                .Color = x.Farbe,
                .GroupUID = x.GruppeUID,
                .CategoryUID = x.KategorieUID,
                .Shortname = x.Kürzel,
                .RoleUID = x.RolleUID,
                .SortId = x.SortId,
                .IsDeleted = x.Storno,
                .TypeUID = x.TypUID})
        End Function
#End Region ' Methods
    End Class
End Namespace
