' Moves MainGroup objects to and from ZeitraumUmsätzeHauptgruppen rows: it reads the groups of one
' stock and writes pending additions, changes and deletions. Reads invoke the factory for a
' short-lived context of their own. Writes reuse a context passed in by the caller, so SaveChanges
' only stages work and the caller must commit it. The pending lists _added, _changed and _deleted
' live in the base class, and rows are matched to groups by ImportHauptgruppeUID against
' MainGroup.Id.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports ExtensionMethods.EnumerableExtensions
Imports Lorvator.DataModels.HumanResources
Imports Models.Sales
Imports Models.Sales.Repositories

Namespace Sales
Public Class MainGroupsRepository
    Inherits RepositoryBase(Of MainGroup)
    Implements IMainGroupsRepository


    ''' <summary>
    ''' Invoked once per read, and the resulting context is disposed as soon as that read ends.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)


    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If

        _contextFactory = contextFactory
    End Sub


    Public Overrides Sub Add(group As MainGroup) Implements IMainGroupsRepository.Add
        MyBase.Add(group)
    End Sub

    Public Overrides Sub Delete(group As MainGroup) Implements IMainGroupsRepository.Delete
        MyBase.Delete(group)
    End Sub

    Public Overrides Sub MarkAsChanged(group As MainGroup) Implements IMainGroupsRepository.MarkAsChanged
        MyBase.MarkAsChanged(group)
    End Sub

    Public Overrides Sub ClearChanges() Implements IMainGroupsRepository.ClearChanges
        MyBase.ClearChanges()
    End Sub

    Public Function GetStockGroups(stock As Integer) As IList(Of MainGroup) Implements IMainGroupsRepository.GetStockGroups
        ' Database rows are loaded first, and the Id key and the same stock filter, expressed on
        ' MainGroup, are then handed to the base class along with them.
        Dim groups = GetMainGroups(Function(x) x.BestandId = stock)

        HandleLocalChanges(groups, Function(x) x.Id, Function(x) x.Stock = stock)

        Return groups
    End Function

    Private Function GetMainGroups(query As Expression(Of Func(Of ZeitraumUmsätzeHauptgruppen, Boolean))) As List(Of MainGroup)
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly()

            ' ToList runs inside the shared overload before the Using block disposes the context,
            ' so the returned list no longer depends on it.
            Return GetMainGroups(context, query)
        End Using
    End Function

    ''' <summary>
    ''' Note the crossed names in the mapping: ImportHauptgruppeUID becomes Id, while HauptgruppeId
    ''' becomes Number.
    ''' </summary>
    Private Shared Function GetMainGroups(context As Entities, query As Expression(Of Func(Of ZeitraumUmsätzeHauptgruppen, Boolean))) As List(Of MainGroup)
        Return context.ZeitraumUmsätzeHauptgruppenSet _
            .Where(query) _
            .Select(Function(group) New MainGroup() With {
                 .ChangedAt = group.GeändertAm,
                 .Id = group.ImportHauptgruppeUID,
                 .Name = group.Bezeichnung,
                 .Number = group.HauptgruppeId,
                 .Shortname = group.Kürzel,
                 .SortId = group.SortId,
                 .Stock = group.BestandId
            }) _
            .ToList
    End Function

    ''' <summary>
    ''' Stages additions, then changes, then deletions in the given context without committing. Each
    ''' step is skipped when its list is empty, so no query with an empty Contains is sent.
    ''' </summary>
    Public Overloads Sub SaveChanges(context As Entities)
        If _added.Count > 0 Then SaveAdded(context)
        If _changed.Count > 0 Then SaveChanged(context)
        If _deleted.Count > 0 Then SaveDeleted(context)
    End Sub

    Private Sub SaveAdded(context As Entities)
        Dim toInsert = _added _
            .Select(Function(group) New ZeitraumUmsätzeHauptgruppen() With {
                    .BestandId = group.Stock,
                    .Bezeichnung = group.Name,
                    .GeändertAm = group.ChangedAt,
                    .HauptgruppeId = group.Number,
                    .ImportHauptgruppeUID = group.Id,
                    .Kürzel = group.Shortname,
                    .SortId = group.SortId
            })

        ' AddRange enumerates the deferred Select here, marking each new row as Added in the
        ' context.
        context.ZeitraumUmsätzeHauptgruppenSet.AddRange(toInsert)
    End Sub

    Private Sub SaveChanged(context As Entities)
        Dim ids = _changed.Select(Function(x) x.Id)
        Dim toUpdate =
            context.ZeitraumUmsätzeHauptgruppenSet _
            .Where(Function(x) ids.Contains(x.ImportHauptgruppeUID)) _
            .ToDictionary(Function(x) x.ImportHauptgruppeUID, Function(x) x)
        Dim updated As ZeitraumUmsätzeHauptgruppen = Nothing

        For Each group In _changed
            ' A changed group with no matching row is skipped silently. ImportHauptgruppeUID is
            ' left alone because it is the match key, and the edits are written when the context
            ' is saved.
            If toUpdate.TryGetValue(group.Id, updated) Then
                updated.BestandId = group.Stock
                updated.Bezeichnung = group.Name
                updated.GeändertAm = group.ChangedAt
                updated.HauptgruppeId = group.Number
                updated.Kürzel = group.Shortname
                updated.SortId = group.SortId
            End If
        Next
    End Sub

    Private Sub SaveDeleted(context As Entities)
        Dim ids = _deleted.Select(Function(x) x.Id)

        ' Rows are loaded first because RemoveRange works on tracked entities. Ids with no row are
        ' simply ignored.
        context.ZeitraumUmsätzeHauptgruppenSet _
            .RemoveRange(context.ZeitraumUmsätzeHauptgruppenSet.
                Where(Function(x) ids.Contains(x.ImportHauptgruppeUID)).
                ToList)
    End Sub

End Class
End Namespace
