' Keeps pending additions, edits and deletions of simple lists in memory and writes them to the
' human-resources entity context in one pass, while reads merge those pending edits over the
' stored rows. Add, Delete and MarkAsChanged only fill three sets, and nothing touches the
' database until a SaveChanges overload stages changed, then deleted, then new lists into a
' context. The parameterless save opens its own context, saves and then clears the sets. The
' context overloads only stage, and they leave saving and clearing to the caller. The unit of work
' builds its repositories from one context factory and saves the list and item repositories
' through a single context.
Imports Models.Repositories
Imports Models.SimpleList

Namespace SimpleList
    <RepositoryComponent>
    Partial Public Class SimpleListRepository
        Implements ISimpleListRepository
        Implements IDataComponent

#Region " Construct "

        ''' <summary>
        ''' Invoked once per save and once per read, so each of those calls works on a fresh context
        ''' that is disposed when the call ends.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        ''' <summary>
        ''' Lists added since the last save or clear; they have no stored row yet, so reads take
        ''' them from memory.
        ''' </summary>
        Private _newLists As New HashSet(Of Models.SimpleList.SimpleList)
        ''' <summary>
        ''' Stored lists edited since the last save; MarkAsChanged skips lists already waiting in
        ''' _newLists.
        ''' </summary>
        Private _changedLists As New HashSet(Of Models.SimpleList.SimpleList)
        ''' <summary>
        ''' Only UIDs are kept for deletions, since the save step needs just the key to find the
        ''' stored list rows and their items.
        ''' </summary>
        Private _deletedLists As New HashSet(Of Guid)

        Public Sub New(ByVal ContextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If ContextFactory Is Nothing Then
                Throw New ArgumentNullException("ContextFactory")
            End If

            _contextFactory = ContextFactory
        End Sub

#End Region

#Region " Edit "

        Public Sub Add(ByVal list As Models.SimpleList.SimpleList) Implements ISimpleListRepository.Add
            If list IsNot Nothing Then
                If Not _newLists.Contains(list) Then
                    _newLists.Add(list)
                End If
            End If
        End Sub

        Public Sub Delete(ByVal list As Models.SimpleList.SimpleList) Implements ISimpleListRepository.Delete
            If list IsNot Nothing Then
                ' A list deleted before it was ever saved is simply dropped from the pending
                ' additions, so no delete is staged for a row that does not exist.
                If _newLists.Contains(list) Then
                    _newLists.Remove(list)
                Else
                    _deletedLists.Add(list.ListUID)
                End If
                ' Dropping it from the changed set stops the save from updating a row that is
                ' being removed.
                _changedLists.Remove(list)
            End If
        End Sub

        Public Sub MarkAsChanged(ByVal list As Models.SimpleList.SimpleList) Implements ISimpleListRepository.MarkAsChanged
            ' A new list needs no change entry because it is inserted with whatever values it
            ' holds at save time.
            If list IsNot Nothing AndAlso Not _newLists.Contains(list) AndAlso Not _changedLists.Contains(list) Then
                _changedLists.Add(list)
            End If
        End Sub

        Public Sub ClearChanges() Implements ISimpleListRepository.ClearChanges, Models.IRepository.ClearChanges
            _newLists.Clear()
            _changedLists.Clear()
            _deletedLists.Clear()
        End Sub

#End Region

#Region " Save "

        Public Sub SaveChanges() Implements Models.IRepository.SaveChanges, ISimpleListRepository.SaveChanges
            ' The connection is opened explicitly and stays open for the whole Using block, so the
            ' staging queries and the final save share it.
            Using db = _contextFactory.Invoke
                db.Database.Connection.Open()
                SaveChanges(db)
                db.SaveChanges()
                ' Cleared only after db.SaveChanges returns; if the save throws, the pending sets
                ' stay intact.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Lets a shared DataComponentContext stage this repository's edits next to other
        ''' components; the caller saves and clears.
        ''' </summary>
        Public Sub SaveChanges(ByVal context As DataComponentContext) Implements IDataComponent.SaveChanges
            SaveChanges(context.EntitiesContext)
        End Sub

        Public Sub SaveChanges(ByVal context As Lorvator.DataModels.HumanResources.Entities)
            ' Each step runs only when its set is non-empty, so an empty set never causes a
            ' database query.
            If _changedLists.Count > 0 Then SaveChangedLists(context)
            If _deletedLists.Count > 0 Then SaveDeletedChanges(context)
            If _newLists.Count > 0 Then SaveNewLists(context)
        End Sub

        Private Sub SaveNewLists(context As Lorvator.DataModels.HumanResources.Entities)
            ' Each new list becomes one inserted row. The creation time is read from the local
            ' clock when the row is staged, and TreeTyp is always TaskChecklists whatever the list
            ' holds.
            context.SimpleListsSet.AddRange(_newLists.Select(Function(x) New Lorvator.DataModels.HumanResources.SimpleLists With {
                                                                 .AbteilungUID = x.DepartmentUID,
                                                                 .BetriebUID = x.BusinessUID,
                                                                 .Bezeichnung = x.Name,
                                                                 .ErstelltAm = DateTime.Now,
                                                                 .Kürzel = x.ShortName,
                                                                 .LinkTyp = CInt(x.LinkTyp),
                                                                 .LinkUID = x.LinkUID,
                                                                 .ListenUID = x.ListUID,
                                                                 .PartnerUID = x.CustomerUID,
                                                                 .Sort = x.Sort,
                                                                 .Status = CInt(x.State),
                                                                 .TreeTyp = HumanResourcesEnums.SimpleListTyp.TaskChecklists
                                                             }))
        End Sub

        ''' <summary>
        ''' The stored rows as SimpleList items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetSimpleLists(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of Models.SimpleList.SimpleList)
            ' Projects every row of SimpleListsSet with no TreeTyp filter; ErstelltAm and TreeTyp
            ' are not carried into the model.
            Return context.SimpleListsSet.Select(Function(x) New Models.SimpleList.SimpleList With {
                .DepartmentUID = x.AbteilungUID,
                .BusinessUID = x.BetriebUID,
                .Name = x.Bezeichnung,
                .ShortName = x.Kürzel,
                .LinkTyp = x.LinkTyp,
                .LinkUID = x.LinkUID,
                .ListUID = x.ListenUID,
                .CustomerUID = x.PartnerUID,
                .Sort = x.Sort,
                .State = x.Status})
        End Function

        Private Sub SaveChangedLists(context As Lorvator.DataModels.HumanResources.Entities)
            Dim changesUIDs = _changedLists.Select(Function(s) s.ListUID)
            ' Fetches all stored rows for the changed UIDs in one query and indexes them by UID;
            ' ToDictionary throws if two stored rows share a ListenUID.
            Dim changesDic = (From s In context.SimpleListsSet Where changesUIDs.Contains(s.ListenUID)).ToDictionary(Function(s) s.ListenUID, Function(s) s)

            Dim change As Lorvator.DataModels.HumanResources.SimpleLists = Nothing
            For Each sl In _changedLists
                ' A changed list with no stored row is skipped without error. The tracked entity
                ' receives the new values, and they are written when the context is saved.
                If changesDic.TryGetValue(sl.ListUID, change) Then
                    With change
                        .AbteilungUID = sl.DepartmentUID
                        .BetriebUID = sl.BusinessUID
                        .Bezeichnung = sl.Name
                        .Kürzel = sl.ShortName
                        .LinkTyp = CInt(sl.LinkTyp)
                        .LinkUID = sl.LinkUID
                        .ListenUID = sl.ListUID
                        .PartnerUID = sl.CustomerUID
                        .Sort = sl.Sort
                        .Status = CInt(sl.State)
                    End With
                End If
            Next
        End Sub

        Private Sub SaveDeletedChanges(context As Lorvator.DataModels.HumanResources.Entities)
            ' Items belonging to a deleted list are removed before the list rows themselves, so
            ' both go out in the same context save.
            context.SimpleListItemsSet.RemoveRange(context.SimpleListItemsSet.Where(Function(s) _deletedLists.Contains(s.SimpleListUID.GetValueOrDefault)))
            context.SimpleListsSet.RemoveRange(context.SimpleListsSet.Where(Function(s) _deletedLists.Contains(s.ListenUID)))
        End Sub

#End Region

#Region " Get "

        Public Function GetSimpleLists(query As Models.Repositories.IQuery(Of Models.SimpleList.SimpleList)) As IEnumerable(Of Models.SimpleList.SimpleList) Implements Models.SimpleList.ISimpleListRepository.GetSimpleLists
            If query Is Nothing Then
                Throw New ArgumentNullException("query")
            End If
            Using db = _contextFactory.Invoke
                db.Database.Connection.Open()
                ' With nothing pending, the whole filter runs in the database query.
                If _newLists.Count = 0 AndAlso _changedLists.Count = 0 AndAlso _deletedLists.Count = 0 Then
                    ' ToList materializes the results inside the Using block, because a deferred
                    ' query would run after the context was disposed.
                    Return GetSimpleLists(db).Where(query.AsExpression).ToList
                Else
                    Return GetSimpleListsWithCache(db, query).ToList
                End If
            End Using
        End Function

        Private Function GetSimpleListsWithCache(context As Lorvator.DataModels.HumanResources.Entities, query As Models.Repositories.IQuery(Of Models.SimpleList.SimpleList)) As IEnumerable(Of Models.SimpleList.SimpleList)
            ' Stored rows whose UID is changed or deleted are left out of the database result, so
            ' a changed row is replaced by its in-memory version and a deleted row disappears.
            Dim excludingUIDs = _changedLists.Select(Function(s) s.ListUID).Union(_deletedLists)

            Dim outcomes = GetSimpleLists(context).Where(Function(x) Not excludingUIDs.Contains(x.ListUID)).Where(query.AsExpression).ToList

            ' The same predicate is compiled to run over the in-memory lists. For example, stored
            ' A, B and C with B changed, C deleted and D new gives A from the database plus B and
            ' D from memory, each kept only if it matches the query; Union lists an object found
            ' in both sets once.
            outcomes.AddRange(_changedLists.Union(_newLists).Where(query.AsExpression.Compile))

            Return outcomes
        End Function
#End Region
    End Class

#Region " Unit of Work "

    ''' <summary>
    ''' Groups the simple-list repositories with the category, group, type and linked-object
    ''' repositories behind one context factory.
    ''' </summary>
    Public Class SimpleListUnitOfWork
        Implements ISimpleListUnitOfWork

        Private _simpleList As SimpleListRepository
        Private _simpleListItem As SimpleListItemRepository
        Private _category As Repositories.Common.CategoriesRepository
        Private _group As Repositories.Common.GroupsRepository
        Private _typ As Repositories.Common.TypesRepository
        Private _linkedObject As Repositories.LinkedObjects.LinkedObjectsUnitOfWork
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

        Public ReadOnly Property SimpleList As Models.SimpleList.ISimpleListRepository Implements ISimpleListUnitOfWork.SimpleList
            Get
                Return _simpleList
            End Get
        End Property

        Public ReadOnly Property SimpleListItem As Models.SimpleList.ISimpleListItemRepository Implements ISimpleListUnitOfWork.SimpleListItem
            Get
                Return _simpleListItem
            End Get
        End Property

        Public ReadOnly Property Category As Models.Common.ICategoriesRepository Implements ISimpleListUnitOfWork.Category
            Get
                Return _category
            End Get
        End Property

        Public ReadOnly Property Group As Models.Common.IGroupsRepository Implements ISimpleListUnitOfWork.Group
            Get
                Return _group
            End Get
        End Property

        Public ReadOnly Property Typ As Models.Common.ITypesRepository Implements ISimpleListUnitOfWork.Typ
            Get
                Return _typ
            End Get
        End Property

        Public ReadOnly Property LinkedObject As Models.LinkedObjects.ILinkedObjectUnitOfWork Implements ISimpleListUnitOfWork.LinkedObject
            Get
                Return _linkedObject
            End Get
        End Property

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException("contextFactory")
            End If
            ' Every repository is built from the same factory, but only the list and item
            ' repositories take part in this unit's save and clear.
            _simpleList = New SimpleListRepository(contextFactory)
            _simpleListItem = New SimpleListItemRepository(contextFactory)
            _category = New Repositories.Common.CategoriesRepository(contextFactory)
            _group = New Repositories.Common.GroupsRepository(contextFactory)
            _typ = New Repositories.Common.TypesRepository(contextFactory)
            _linkedObject = New Repositories.LinkedObjects.LinkedObjectsUnitOfWork(contextFactory)
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' The category, group, type and linked-object repositories are not cleared here.
        ''' </summary>
        Public Sub ClearChanges() Implements Models.IRepository.ClearChanges
            _simpleList.ClearChanges()
            _simpleListItem.ClearChanges()
        End Sub

        Public Sub SaveChanges() Implements Models.IRepository.SaveChanges
            Using db = _contextFactory.Invoke
                db.Database.Connection.Open()
                ' Both repositories stage into this one context, so a single db.SaveChanges writes
                ' lists and items together.
                SaveChanges(db)
                db.SaveChanges()
                ' Runs only after the database save succeeds, so the pending edits are kept if it
                ' throws.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Only the list and item repositories are staged here. Nothing is cleared: the pending
        ''' edits are written when the caller saves the context, and the caller clears them then.
        ''' </summary>
        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
            ' Lists are staged before items, and both go into the caller's context.
            _simpleList.SaveChanges(context)
            _simpleListItem.SaveChanges(context)
        End Sub
    End Class

#End Region

End Namespace
