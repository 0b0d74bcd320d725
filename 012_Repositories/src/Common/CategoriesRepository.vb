' A repository for categories that keeps added and changed Category objects in memory and merges
' them with rows read from the KategorienSet table. Reads map each stored row to a Category but
' skip rows whose ids are in the changed set, so the in-memory copies take their place.
' SaveChanges either opens its own context, writes the pending edits and inserts, commits and
' clears the buffers, or only stages them on a context supplied through IDataComponent.
' ClearChanges discards pending work without writing it.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models
Imports Models.Common
Imports Repositories.Common
' ReSharper disable UnusedMember.Global

Namespace Common
  <[RepositoryComponent]>
  Public Class CategoriesRepository
    Implements ICategoriesRepository
    Implements IDataComponent

#Region " Construction and initialization "

    ''' <summary>
    ''' Every read and save calls the factory for a fresh context and disposes it at the end of that
    ''' call.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      _contextFactory = contextFactory
    End Sub

    Private ReadOnly _contextFactory As Func(Of Entities)

#End Region

#Region " Add an category "

    ''' <summary>
    ''' Both sets ignore duplicates by Category equality. A category that is both added and marked
    ''' changed sits in both sets.
    ''' </summary>
    Private _changedCategories As New HashSet(Of Category)()
    Private _newCategories As New HashSet(Of Category)()

    Public Sub Add(category As Category) Implements ICategoriesRepository.Add
      If category Is Nothing OrElse _newCategories.Contains(category) Then Return
      _newCategories.Add(category)
    End Sub

    ''' <summary>
    ''' Only queues the object. On save it is written only if a stored row with its id already
    ''' exists.
    ''' </summary>
    Public Sub MarkAsChanged(category As Category) Implements ICategoriesRepository.MarkAsChanged
      If category Is Nothing OrElse _changedCategories.Contains(category) Then Return
      _changedCategories.Add(category)
    End Sub

#End Region

#Region " Get categories "

    ''' <summary>
    ''' With getDeleted False, a changed category whose IsDeleted is True is left out twice over:
    ''' its stored copy is excluded by id and its buffered copy by the flag.
    ''' </summary>
    Public Function GetCategories(type As KategorieTypen, Optional getDeleted As Boolean = False) As IEnumerable(Of Category) Implements ICategoriesRepository.GetCategories
      Using context = _contextFactory.Invoke()
        context.SetAsReadOnly()
        Dim allCategories As List(Of Category) = GetCategories(context).Where(Function(x) (x.Type = type) AndAlso (getDeleted OrElse Not x.IsDeleted)).ToList()
        Dim changedCategories As IEnumerable(Of Category) = _changedCategories.Union(_newCategories).Where(Function(x) x.Type = type AndAlso (getDeleted OrElse Not x.IsDeleted))
        ' allCategories is already materialized, but the buffered part of the Union is evaluated
        ' lazily. Enumerating the result after the context is disposed still works and reflects
        ' the buffers as they are at that time.
        Return allCategories.Union(changedCategories).Select(Function(x) x)
      End Using
    End Function

    ''' <summary>
    ''' Buffered objects are checked first, so pending edits shadow stored values. Deleted
    ''' categories are returned either way.
    ''' </summary>
    Public Function GetCategory(id As Guid) As Category Implements ICategoriesRepository.GetCategory
      Dim result = _changedCategories.Union(_newCategories).Where(Function(x) x.CategoryUID = id).FirstOrDefault()
      If result Is Nothing Then
        Using context = _contextFactory.Invoke()
          result = GetCategories(context).Where(Function(x) x.CategoryUID = id).FirstOrDefault()
        End Using
      End If
      Return result
    End Function

    ''' <summary>
    ''' Entity Framework translates the Contains over the in-memory ids into the SQL query. The
    ''' integer Typ column is cast to the enum.
    ''' </summary>
    Private Function GetCategories(context As Entities) As IQueryable(Of Category)
      Dim changedCategoriesIds = _changedCategories.Select(Function(x) x.CategoryUID)
      Return _
        From category As Kategorien In context.KategorienSet
        Where Not changedCategoriesIds.Contains(category.KategorieUID)
        Select New Category With {
        .CategoryUID = category.KategorieUID,
        .Color = category.Farbe,
        .IsDeleted = category.Storno,
        .Name = category.Bezeichnung,
        .Note = category.Notiz,
        .ShortName = category.Kürzel,
        .SortId = category.SortId,
        .Type = CType(category.Typ, KategorieTypen)
      }
    End Function

#End Region

#Region " Save the changed categories "

    Public Sub ClearChanges() Implements IRepository.ClearChanges
      _changedCategories.Clear()
      _newCategories.Clear()
    End Sub

    ''' <summary>
    ''' Commit comes before ClearChanges. If context.SaveChanges throws, the buffers are kept so the
    ''' same changes can be saved again.
    ''' </summary>
    Public Sub SaveChanges() Implements ICategoriesRepository.SaveChanges, IRepository.SaveChanges
      Using context = _contextFactory.Invoke()
        ' An explicitly opened connection stays open for both the lookup query and the commit
        ' until the context is disposed.
        context.Database.Connection.Open()
        SaveChanges(context)
        context.SaveChanges()
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Only stages the changes. The caller must commit the context, and the buffers are not
    ''' cleared.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedCategories.Count > 0 Then SaveChangedCategories(context)
      If _newCategories.Count > 0 Then SaveNewCategories(context)
    End Sub

    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
      SaveChanges(context.EntitiesContext)
    End Sub

    Private Sub SaveChangedCategories(context As Entities)
      If _changedCategories.Count <> 0 Then
        Dim changedCategoryIds = _changedCategories.Select(Function(x) x.CategoryUID)
        ' Loads the tracked rows for the changed ids by key. A changed category with no stored row
        ' is skipped silently.
        Dim changedCategories As Dictionary(Of Guid, Kategorien) = (
          From _category As Kategorien In context.KategorienSet
          Where changedCategoryIds.Contains(_category.KategorieUID)
        ).ToDictionary(Function(k) k.KategorieUID, Function(x) x)

        Dim category As Kategorien = Nothing

        For Each storedCategory In _changedCategories
          If changedCategories.TryGetValue(storedCategory.CategoryUID, category) Then
            category.Bezeichnung = storedCategory.Name
            category.Farbe = storedCategory.Color
            category.KategorieUID = storedCategory.CategoryUID
            category.Kürzel = storedCategory.ShortName
            category.Notiz = storedCategory.Note
            category.SortId = storedCategory.SortId
            category.Storno = storedCategory.IsDeleted
            category.Typ = CType(storedCategory.Type, Integer)
          End If
        Next
      End If
    End Sub

    Private Sub SaveNewCategories(context As Entities)
      If _newCategories.Count <> 0 Then
        ' The projection is lazy. AddRange enumerates it and so creates the new entity objects.
        Dim newCategories As IEnumerable(Of Kategorien) = _newCategories.Select(Function(f) New Kategorien With {
                                                                                  .Bezeichnung = f.Name, .Farbe = f.Color, .KategorieUID = f.CategoryUID, .Kürzel = f.ShortName, .Notiz = f.Note, .SortId = f.SortId, .Storno = f.IsDeleted, .Typ = CType(f.Type, Integer)
                                                                                  })
        context.KategorienSet.AddRange(newCategories)
      End If
    End Sub

#End Region

#Region " Get Category Entites "

    ''' <summary>
    ''' No buffered objects are merged here. Because the query excludes ids in the changed set, a
    ''' category marked changed is missing from the result even when its id is requested.
    ''' </summary>
    Public Function GetCategories(ids As IEnumerable(Of Guid)) As IEnumerable(Of Category) Implements ICategoriesRepository.GetCategories
      Using context = _contextFactory.Invoke()
        context.SetAsReadOnly()
        context.Database.Connection.Open()
        Return GetCategories(context).Where(Function(s) ids.Contains(s.CategoryUID)).ToList()
      End Using
    End Function

    Class CategoryData
      Public Property Id As Guid
      Public Property Name As String
      Public Property Shortname As String
      Public Property Color As Integer
      Public Property SortId As Integer
    End Class

    ''' <summary>
    ''' Reads straight from the given context and ignores any buffered changes. ToDictionary throws
    ''' if two rows share an id.
    ''' </summary>
    Public Shared Function GetCategoryData(context As Entities, categoryIds As IEnumerable(Of Guid)) As Dictionary(Of Guid, CategoryData)
      Dim qry = From category In context.KategorienSet
                Where categoryIds.Contains(category.KategorieUID)
                Select New CategoryData With {
                  .Color = category.Farbe,
                  .Id = category.KategorieUID,
                  .Name = category.Bezeichnung,
                  .Shortname = category.Kürzel,
                  .SortId = category.SortId
                }

      Return qry.ToDictionary(Function(k) k.Id, Function(v) v)
    End Function

#End Region

  End Class
End Namespace
