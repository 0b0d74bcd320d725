' Keeps new and edited groups in memory, merges them into reads from the HumanResources database
' and writes them out when changes are saved. Reads open a short-lived context from the factory,
' project Gruppen rows into Group models and combine them with the pending groups. Saving either
' commits through its own context or only stages changes on a context the caller supplies. Edited
' groups are staged before new ones, and only the parameterless SaveChanges commits and then
' empties both pending sets.
Imports System.Data.Entity
Imports DynamicInterfaceProxy
Imports ExtensionMethods
Imports ExtensionMethods.Operators
Imports Lorvator.DataModels
Imports HumanResourcesEnums
Imports Models
Imports Models.Common

Namespace Common

  <RepositoryComponent>
  Public Class GroupsRepository
    Implements IGroupsRepository
    Implements IDataComponent

    ''' <summary>
    ''' Each public method that touches the database creates and disposes its own context through
    ''' this factory, so no context outlives a single call.
    ''' </summary>
    Private _contextFactory As Func(Of HumanResources.Entities)
    ''' <summary>
    ''' Pending groups are held here until saved. Add and MarkAsChanged ignore null and anything
    ''' already in the set.
    ''' </summary>
    Private _changedGroups As New HashSet(Of Group)
    Private _newGroups As New HashSet(Of Group)

    Public Sub New(contextFactory As Func(Of HumanResources.Entities))

      If contextFactory Is Nothing Then
        Throw New ArgumentNullException(NameOf(contextFactory))
      End If

      _contextFactory = contextFactory

    End Sub

    Public Sub Add(group As Group) Implements IGroupsRepository.Add

      If (group) IsNot Nothing AndAlso (Not _newGroups.Contains(group)) Then

        _newGroups.Add(group)

      End If

    End Sub

    Public Sub MarkAsChanged(group As Group) Implements IGroupsRepository.MarkAsChanged

      If (group) IsNot Nothing AndAlso (Not _changedGroups.Contains(group)) Then

        _changedGroups.Add(group)

      End If

    End Sub

    ''' <summary>
    ''' Pending groups are searched first, so an unsaved edit or addition wins over the stored row.
    ''' The database is queried only when no pending group has this id.
    ''' </summary>
    Public Function GetGroup(id As Guid) As Group Implements IGroupsRepository.GetGroup

      Dim newOrChangedGroup As Group = (_changedGroups.Union(_newGroups)).Where(Function(x) x.GroupUID = id).FirstOrDefault()

      If newOrChangedGroup Is Nothing Then

        Using context As HumanResources.Entities = _contextFactory.Invoke()

          newOrChangedGroup = Me.GetGroups(context).Where(Function(x) x.GroupUID = id).FirstOrDefault()

        End Using

      End If

      Return newOrChangedGroup

    End Function

    Public Function GetGroups(type As GruppeTypen, Optional getDeleted As Boolean = False) As IEnumerable(Of Group) Implements IGroupsRepository.GetGroups

      ' The database rows are materialized with ToList before the context is disposed. The pending
      ' part of the result stays a deferred query over the sets, so it reflects them at
      ' enumeration time.
      Using context As HumanResources.Entities = _contextFactory.Invoke()

        context.SetAsReadOnly()

        Dim dbGroups As List(Of Group) = Nothing

        ' With getDeleted False, groups flagged IsDeleted are dropped. With True, every group of
        ' the type is kept.
        dbGroups = Me.GetGroups(context).Where(Function(x) x.Type = type AndAlso (getDeleted OrElse Not x.IsDeleted)).ToList()

        ' Duplicates between pending and stored groups are removed only as far as Group's own
        ' equality comparison allows.
        Return _changedGroups.Union(_newGroups).Where(Function(x) x.Type = type AndAlso (getDeleted OrElse Not x.IsDeleted)).Union(dbGroups).Select(Function(x) x)

      End Using

    End Function

    ''' <summary>
    ''' The result stays an IQueryable, so callers' Where filters are composed into the same
    ''' database query before anything is loaded. Each row's category ids are collected into
    ''' Categories, and Typ is cast to GruppeTypen.
    ''' </summary>
    Private Function GetGroups(context As HumanResources.Entities) As IQueryable(Of Group)

      Dim newGroupIds As IEnumerable(Of Guid) = _changedGroups.Select(Function(x) x.GroupUID)

      Return context.GruppenSet.Select(Function(x) New With {.x = x, .categories = x.GruppenKategorien.Select(Function(c) c.KategorieUID).ToList}) _
        .Select(Function(x) New Group With {.Categories = x.categories,
                                  .Color = x.x.Farbe,
                                  .GroupUID = x.x.GruppeUID,
                                  .IsDeleted = x.x.Storno,
                                  .Name = x.x.Bezeichnung,
                                  .Note = x.x.Notiz,
                                  .OnlyForDefinedCategories = x.x.NurFuerDefinierteKategorien,
                                  .ShortName = x.x.Kürzel,
                                  .SortId = x.x.SortId,
                                  .Type = CType(x.x.Typ, GruppeTypen)})

    End Function

    ''' <summary>
    ''' Discards pending work without writing anything. It is also run after a successful commit.
    ''' </summary>
    Public Sub ClearChanges() Implements IGroupsRepository.ClearChanges

      _changedGroups.Clear()
      _newGroups.Clear()

    End Sub

    Public Sub SaveChanges() Implements IDataComponent.SaveChanges

      Using context As HumanResources.Entities = _contextFactory.Invoke()

        ' An explicitly opened connection stays open for the whole context, so staging and
        ' committing use one connection.
        context.Database.Connection.Open()

        Me.SaveChanges(context)
        context.SaveChanges()
        ' Runs only if context.SaveChanges did not throw. After a failure the pending sets are
        ' kept and the save can be repeated.
        Me.ClearChanges()

      End Using

    End Sub

    ''' <summary>
    ''' Only stages inserts, updates and deletes on the given context. Committing them, and calling
    ''' ClearChanges afterwards, is left to the caller.
    ''' </summary>
    Public Sub SaveChanges(context As HumanResources.Entities)

      If _changedGroups.Count > 0 Then

        Me.SaveChangedGroups(context)

      End If

      If _newGroups.Count > 0 Then

        Me.SaveNewGroups(context)

      End If

    End Sub

    ''' <summary>
    ''' Stages onto the shared entities context of a larger save. The pending sets are not cleared
    ''' here.
    ''' </summary>
    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges

      Me.SaveChanges(context.EntitiesContext)

    End Sub

    ''' <summary>
    ''' All stored rows and category links for the edited groups are loaded up front in two queries
    ''' and indexed by group id. An edited group with no stored row is skipped, not inserted.
    ''' </summary>
    Private Sub SaveChangedGroups(context As HumanResources.Entities)

      Dim newGroupIds As IEnumerable(Of Guid) = _changedGroups.Select(Function(x) x.GroupUID)

      Dim groupInDBSets As Dictionary(Of Guid, HumanResources.Gruppen) = Nothing
      Dim groupCategoriesInDB As IEnumerable(Of HumanResources.GruppenKategorien) = Nothing
      Dim groupCategorieDictionary As Dictionary(Of Guid, IEnumerable(Of HumanResources.GruppenKategorien)) = Nothing
      Dim groupInDB As HumanResources.Gruppen = Nothing

      groupInDBSets = context.GruppenSet.Where(Function(x) newGroupIds.Contains(x.GruppeUID)).ToDictionary(Function(x) x.GruppeUID, Function(x) x)
      groupCategoriesInDB = context.GruppenKategorienSet.Where(Function(x) newGroupIds.Contains(x.GruppeUID)).ToList()
      groupCategorieDictionary = groupCategoriesInDB.GroupBy(Function(x) x.GruppeUID, Function(GruppeUID, a) New With {GruppeUID, .Group = a}).ToDictionary(Function(x) x.GruppeUID, Function(x) x.Group)
      groupCategoriesInDB = Nothing
      groupInDB = Nothing

      For Each grp As Group In _changedGroups

        If groupInDBSets.TryGetValue(grp.GroupUID, groupInDB) Then

          groupInDB.Bezeichnung = grp.Name
          groupInDB.Farbe = grp.Color
          groupInDB.GruppeUID = grp.GroupUID
          groupInDB.Kürzel = grp.ShortName
          groupInDB.Notiz = grp.Note
          groupInDB.NurFuerDefinierteKategorien = grp.OnlyForDefinedCategories
          groupInDB.SortId = grp.SortId
          groupInDB.Storno = grp.IsDeleted
          groupInDB.Typ = grp.Type

          ' Despite the names, oldCategoryIds holds the categories the group should have, and
          ' categoriesToAdd holds those already linked. For example, stored links {A,B} and wanted
          ' {B,C} remove A, keep B and add C with a fresh ZuweisungUID.
          If grp.OnlyForDefinedCategories AndAlso
            grp.Categories IsNot Nothing AndAlso
            (grp.Categories.Count > 0) Then

            Dim oldCategoryIds = New HashSet(Of Guid)(grp.Categories)
            groupCategoriesInDB = If(groupCategorieDictionary.ContainsKey(grp.GroupUID),
                                     groupCategorieDictionary(grp.GroupUID),
                                     New HumanResources.GruppenKategorien() {})

            ' Alle nicht mehr benötigten Kategorien dieser Gruppe entfernen
            context.GruppenKategorienSet.RemoveRange(groupCategoriesInDB.Where(Function(x) (Not oldCategoryIds.Contains(x.KategorieUID))))

            ' Da die zu benötigenden Guids vom Client kommen, müssen wir alle,
            ' die bereits existieren - also in groupCategoriesInDB enthalten sind - nicht mehr hinzufügen
            Dim categoriesToAdd As HashSet(Of Guid) = New HashSet(Of Guid)(groupCategoriesInDB.Select(Function(x) x.KategorieUID))

            context.GruppenKategorienSet.AddRange(oldCategoryIds.Where(Function(x) (Not categoriesToAdd.Contains(x))).Select(Function(x) New HumanResources.GruppenKategorien() With
                                                                                                                      {.GruppeUID = grp.GroupUID, .KategorieUID = x, .ZuweisungUID = Guid.NewGuid()}))

          ElseIf groupCategorieDictionary.TryGetValue(grp.GroupUID, groupCategoriesInDB) Then

            context.GruppenKategorienSet.RemoveRange(groupCategoriesInDB)

          End If

        End If

      Next

    End Sub

    ''' <summary>
    ''' Every new group gets one link per category id, whatever OnlyForDefinedCategories says.
    ''' Nothing is treated as an empty list. Rows and links are added in two batches at the end.
    ''' </summary>
    Private Sub SaveNewGroups(context As HumanResources.Entities)

      Dim groupsToSave As List(Of HumanResources.Gruppen) = New List(Of HumanResources.Gruppen)
      Dim categoriesToSave As List(Of HumanResources.GruppenKategorien) = New List(Of HumanResources.GruppenKategorien)

      For Each grp As Group In _newGroups

        groupsToSave.Add(New HumanResources.Gruppen() With
                             {
              .Bezeichnung = grp.Name,
              .Farbe = grp.Color,
              .GruppeUID = grp.GroupUID,
              .Kürzel = grp.ShortName,
              .Notiz = grp.Note,
              .NurFuerDefinierteKategorien = grp.OnlyForDefinedCategories,
              .SortId = grp.SortId,
              .Storno = grp.IsDeleted,
              .Typ = grp.Type
            })

        For Each c As Guid In If(grp.Categories, New Guid() {})

          categoriesToSave.Add(New HumanResources.GruppenKategorien() With {.GruppeUID = grp.GroupUID, .KategorieUID = c, .ZuweisungUID = Guid.NewGuid})

        Next

      Next

      context.GruppenSet.AddRange(groupsToSave)
      context.GruppenKategorienSet.AddRange(categoriesToSave)

    End Sub

    ''' <summary>
    ''' Reads only stored rows and does not consult the pending sets. The list is materialized
    ''' before the context is disposed.
    ''' </summary>
    Public Function GetGroups(ids As IEnumerable(Of Guid)) As IEnumerable(Of Group) Implements IGroupsRepository.GetGroups

      Using context As HumanResources.Entities = _contextFactory.Invoke()

        context.SetAsReadOnly()

        context.Database.Connection.Open()

        Return Me.GetGroups(context).Where(Function(s) ids.Contains(s.GroupUID)).ToList()

      End Using

    End Function

    ''' <summary>
    ''' Uses the caller's context and leaves disposing it to the caller. Requested ids with no row
    ''' are simply absent from the dictionary.
    ''' </summary>
    Public Shared Function GetGroupData(context As HumanResources.Entities, groupIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, GroupData)

      Return context.GruppenSet.Where(Function(group) groupIds.Contains(group.GruppeUID)).
          Select(Function(group) New GroupData() With {.Color = group.Farbe, .Id = group.GruppeUID, .Name = group.Bezeichnung, .Shortname = group.Kürzel, .SortId = group.SortId}).ToDictionary(Function(k) k.Id, Function(v) v)

    End Function

    ''' <summary>
    ''' Holds a lightweight read-only projection of a group's display fields, keyed by Id in
    ''' GetGroupData's result.
    ''' </summary>
    Public Class GroupData

      Public Property Id As Guid
      Public Property Name As String
      Public Property Shortname As String
      Public Property Color As Integer
      Public Property SortId As Integer

    End Class

  End Class

End Namespace
