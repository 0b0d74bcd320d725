' Keeps new, changed and deleted wishes in memory and writes them to the database in one context
' when SaveChanges runs. Reads join stored wish rows with their type rows, then merge in the
' buffered new and changed wishes and drop the deleted ones. The three pending sets are shared by
' reads and saves, and they are cleared only after the context save succeeds. Stored rows are
' matched by employment UID and day, not by an id.
Imports Models
Imports System.Linq.Expressions
Imports Models.EmployeePortal
Imports Models.Repositories
Imports EmployeePortalModel = Models.EmployeePortal
Imports System.Data.Entity
Imports WishEntity = Lorvator.DataModels.HumanResources.ADR_Wünsche
Namespace EmployeePortal

    Public Class WishesRepository : Implements IGenericRepository(Of Wish)

        ''' <summary>
        ''' Invoked once per GetItems or SaveChanges call; each context is disposed when its Using
        ''' block ends.
        ''' </summary>
        Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
        ''' <summary>
        ''' Membership in these sets relies on Wish equality and decides which staging steps
        ''' SaveChanges runs.
        ''' </summary>
        Private ReadOnly _changedWishes As New HashSet(Of EmployeePortalModel.Wish)
        Private ReadOnly _deletedWishes As New HashSet(Of EmployeePortalModel.Wish)
        Private ReadOnly _newWishes As New HashSet(Of EmployeePortalModel.Wish)

        Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub Add(Item As Wish) Implements IGenericRepository(Of Wish).Add
            ' Adding a wish that is already pending is ignored.
            If Item Is Nothing OrElse _newWishes.Contains(Item) Then Exit Sub
            _newWishes.Add(Item)
        End Sub

        Public Sub Delete(Item As Wish) Implements IGenericRepository(Of Wish).Delete
            If Item Is Nothing OrElse _deletedWishes.Contains(Item) Then Exit Sub
            ' Deleting a wish that was only added cancels the insert, so nothing reaches the
            ' database for it. Its change mark is dropped either way, so a deleted wish is never
            ' also updated.
            If _newWishes.Contains(Item) Then
                _newWishes.Remove(Item)
            Else
                _deletedWishes.Add(Item)
            End If
            _changedWishes.Remove(Item)
        End Sub

        Public Sub MarkAsChanged(Item As Wish) Implements IGenericRepository(Of Wish).MarkAsChanged
            If Item Is Nothing OrElse _changedWishes.Contains(Item) Then Exit Sub
            _changedWishes.Add(Item)
        End Sub

        Public Function GetItem(id As Guid) As Wish Implements IGenericRepository(Of Wish).GetItem
            ' Wishes have no id lookup here, so callers must use GetItems with a query.
            Throw New NotSupportedException()
        End Function

        Public Function GetItems(query As IQuery(Of Wish)) As IEnumerable(Of Wish) Implements IGenericRepository(Of Wish).GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            Using context = _contextFactory.Invoke
                ' The expression runs against the database, and ToList loads the rows before the
                ' context is disposed.
                Dim loadedWishes = GetWishes(context).Where(query.AsExpression).ToList
                ' Buffered wishes are filtered with the same expression through LINQ to Objects,
                ' and Union drops a wish that is both changed and new.
                Dim staticWishModels = _changedWishes.Union(_newWishes).Select(Function(x) x).AsQueryable.Where(query.AsExpression)
                ' Union yields the buffered wishes first and skips later equal ones, so an edited
                ' copy wins over its stored row. Deleted wishes are excluded last.
                Return staticWishModels.Union(loadedWishes) _
                                   .Where(Function(x) Not _deletedWishes.Contains(x)) _
                                   .ToList
            End Using
        End Function
        ''' <summary>
        ''' This is an inner join, so a wish whose type UID has no type row is left out.
        ''' </summary>
        Private Function GetWishes(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of EmployeePortalModel.Wish)
            Dim wishes = context.ADR_WünscheSet
            Dim types = context.FST_WunschbuchtypenSet
            Return wishes.Join(types,
                            Function(wish) wish.WunschbuchtypUID,
                            Function(type) type.WunschbuchtypUID,
                            Function(wish, type) New EmployeePortalModel.Wish With
                                                 {
                                                   .Day = wish.Datum,
                                                   .EmploymentUID = wish.BeschäftigungUID,
                                                   .Note = wish.Bemerkung,
                                                   .TypeColor = type.Farbe,
                                                   .TypeKind = type.Wunschart,
                                                   .TypeShortname = type.Kürzel,
                                                   .TypeUID = wish.WunschbuchtypUID
                                                 })
        End Function

        Public Sub ClearChanges() Implements IGenericRepository(Of Wish).ClearChanges
            _changedWishes.Clear()
            _deletedWishes.Clear()
            _newWishes.Clear()
        End Sub

        Public Sub SaveChanges() Implements IGenericRepository(Of Wish).SaveChanges
            ' With nothing pending, no context is created.
            If _changedWishes.Count = 0 AndAlso _deletedWishes.Count = 0 AndAlso _newWishes.Count = 0 Then Return

            Using context = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps one connection for the lookup queries
                ' and the final save.
                context.Database.Connection.Open()
                ' Staging only marks entities; nothing is written until context.SaveChanges. If
                ' that throws, ClearChanges is skipped and the pending sets stay for a retry.
                SaveChanges(context)

                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending work into a caller's context without saving it or clearing the
        ''' pending sets.
        ''' </summary>
        Public Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
            If _changedWishes.Count > 0 Then SaveChangedWishes(context)
            If _deletedWishes.Count > 0 Then SaveDeletedWishes(context)
            If _newWishes.Count > 0 Then SaveNewWishes(context)
        End Sub

        Private Sub SaveChangedWishes(context As Lorvator.DataModels.HumanResources.Entities)
            ' Collecting distinct employments and days loads all candidate rows in one query. For
            ' changed wishes (E1, D1) and (E2, D2), rows (E1, D2) and (E2, D1) also load, and the
            ' exact match below ignores them.
            Dim employmentUIDs As New HashSet(Of Guid)
            Dim wishDates As New HashSet(Of Date)

            For Each wish In _changedWishes
                If Not employmentUIDs.Contains(wish.EmploymentUID) Then employmentUIDs.Add(wish.EmploymentUID)
                If Not wishDates.Contains(wish.Day) Then wishDates.Add(wish.Day)
            Next

            Dim wishEntities = context.ADR_WünscheSet.Where(Function(x) employmentUIDs.Contains(x.BeschäftigungUID) AndAlso wishDates.Contains(x.Datum)).ToList

            For Each changedWish In _changedWishes
                Dim currentWish = wishEntities.FirstOrDefault(Function(x) x.BeschäftigungUID = changedWish.EmploymentUID AndAlso x.Datum = changedWish.Day)

                ' A changed wish with no stored row is skipped.
                If currentWish IsNot Nothing Then
                    currentWish.Bemerkung = changedWish.Note
                    currentWish.WunschbuchtypUID = changedWish.TypeUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedWishes(context As Lorvator.DataModels.HumanResources.Entities)
            Dim employmentUIDs As New HashSet(Of Guid)
            Dim wishDates As New HashSet(Of Date)

            For Each wish In _deletedWishes
                If Not employmentUIDs.Contains(wish.EmploymentUID) Then employmentUIDs.Add(wish.EmploymentUID)
                If Not wishDates.Contains(wish.Day) Then wishDates.Add(wish.Day)
            Next

            Dim wishEntities = context.ADR_WünscheSet.Where(Function(x) employmentUIDs.Contains(x.BeschäftigungUID) AndAlso wishDates.Contains(x.Datum)).ToList

            For Each deletedWish In _deletedWishes
                Dim currentWish = wishEntities.FirstOrDefault(Function(x) x.BeschäftigungUID = deletedWish.EmploymentUID AndAlso x.Datum = deletedWish.Day)

                ' A deleted wish with no stored row is skipped.
                If currentWish IsNot Nothing Then
                    context.ADR_WünscheSet.Remove(currentWish)
                End If
            Next
        End Sub

        Private Sub SaveNewWishes(context As Lorvator.DataModels.HumanResources.Entities)
            ' Only note, employment, day and type UID are stored; the type's color, kind and short
            ' name come from the join when read back.
            Dim changedWishes = _newWishes.Select(Function(wish) New WishEntity() With {.Bemerkung = wish.Note, .BeschäftigungUID = wish.EmploymentUID, .Datum = wish.Day, .WunschbuchtypUID = wish.TypeUID})
            context.ADR_WünscheSet.AddRange(changedWishes)
        End Sub

    End Class
End Namespace
