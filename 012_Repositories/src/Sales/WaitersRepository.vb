' Maps waiter rows of the ZeitraumUmsätzeBediener table to Waiter models and back. Reads open a
' short-lived context from the injected factory, project matching rows into new Waiter objects,
' and then pass the list to HandleLocalChanges along with the same filter. Writes are held in the
' inherited _added, _changed and _deleted collections. SaveChanges replays them onto a
' caller-supplied context as inserts, in-place updates and removals, matched by ImportBedienerUID,
' and commits nothing itself.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Sales
Imports Models.Sales.Repositories

Namespace Sales

    Public Class WaitersRepository : Inherits RepositoryBase(Of Waiter) : Implements IWaitersRepository

        ''' <summary>
        ''' Invoked once per read, so each query gets its own context, which is disposed when the
        ''' read ends.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Fails at construction rather than on the first read.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' These overrides only forward to the base class so that its behaviour is bound to the
        ''' IWaitersRepository members.
        ''' </summary>
        Public Overrides Sub Add(ByVal group As Waiter) Implements IWaitersRepository.Add
            MyBase.Add(group)
        End Sub

        Public Overrides Sub Delete(ByVal group As Waiter) Implements IWaitersRepository.Delete
            MyBase.Delete(group)
        End Sub

        Public Overrides Sub MarkAsChanged(ByVal group As Waiter) Implements IWaitersRepository.MarkAsChanged
            MyBase.MarkAsChanged(group)
        End Sub

        Public Overrides Sub ClearChanges() Implements IWaitersRepository.ClearChanges
            MyBase.ClearChanges()
        End Sub

        Public Function GetStockWaiters(ByVal stock As Integer) As IList(Of Waiter) Implements IWaitersRepository.GetStockWaiters
            ' Get all waiters of the stock
            GetStockWaiters = GetWaiters(Function(x) x.BestandId = stock)

            ' Handle stock waiters with local changes 
            HandleLocalChanges(GetStockWaiters, Function(x) x.Id, Function(x) x.Stock = stock)
        End Function

        Private Function GetWaiters(ByVal query As Expression(Of Func(Of ZeitraumUmsätzeBediener, Boolean))) As List(Of Waiter)
            Using context As Entities = _contextFactory.Invoke
                ' Rows are only projected here and never written back through this context.
                context.SetAsReadOnly()

                ' Get waiters from the context
                GetWaiters = GetWaiters(context, query)
            End Using
        End Function

        Private Shared Function GetWaiters(ByVal context As Entities, query As Expression(Of Func(Of ZeitraumUmsätzeBediener, Boolean))) As List(Of Waiter)
            ' ToList materializes the rows before the calling Using block disposes the context.
            Return (From waiter In context.ZeitraumUmsätzeBedienerSet.Where(query)
                    Select New Waiter With {.ChangedAt = waiter.GeändertAm, .FirstName = waiter.Vorname, .Id = waiter.ImportBedienerUID,
              .LastName = waiter.Name, .Nickname = waiter.Rufname, .Number = waiter.BedienerId, .Stock = waiter.BestandId}).ToList
        End Function

        ''' <summary>
        ''' Saves changes in the specifed context
        ''' </summary>
        Public Overloads Sub SaveChanges(ByVal context As Entities)
            ' Save added waiters
            If _added.Count > 0 Then SaveAdded(context)
            ' Save changed waiters
            If _changed.Count > 0 Then SaveChanged(context)
            ' Save deleted waiters
            If _deleted.Count > 0 Then SaveDeleted(context)
        End Sub

        Private Sub SaveAdded(ByVal context As Entities)
            ' This query is deferred and only runs when AddRange enumerates it.
            Dim entities = From waiter In _added
                         Select New ZeitraumUmsätzeBediener With {.BedienerId = waiter.Number,
                                                                  .BestandId = waiter.Stock,
                                                                  .GeändertAm = waiter.ChangedAt,
                                                                  .ImportBedienerUID = waiter.Id,
                                                                  .Name = waiter.LastName,
                                                                  .Rufname = waiter.Nickname,
                                                                  .Vorname = waiter.FirstName}

            context.ZeitraumUmsätzeBedienerSet.AddRange(entities)
        End Sub

        Private Sub SaveChanged(ByVal context As Entities)
            Dim guids = _changed.Select(Function(x) x.Id)
            ' All changed rows are loaded in one query. ToDictionary throws if two rows share an
            ' ImportBedienerUID.
            Dim waiters = context.ZeitraumUmsätzeBedienerSet.Where(Function(x) guids.Contains(x.ImportBedienerUID)).ToDictionary(Function(x) x.ImportBedienerUID, Function(x) x)

            Dim databaseWaiter As ZeitraumUmsätzeBediener = Nothing
            For Each waiter In _changed
                ' A changed waiter with no stored row is skipped. ImportBedienerUID is never
                ' overwritten because it is the match key.
                If waiters.TryGetValue(waiter.Id, databaseWaiter) Then
                    databaseWaiter.BedienerId = waiter.Number
                    databaseWaiter.BestandId = waiter.Stock
                    databaseWaiter.GeändertAm = waiter.ChangedAt
                    databaseWaiter.Name = waiter.LastName
                    databaseWaiter.Rufname = waiter.Nickname
                    databaseWaiter.Vorname = waiter.FirstName
                End If
            Next
        End Sub

        Private Sub SaveDeleted(ByVal context As Entities)
            Dim guids = _deleted.Select(Function(x) x.Id)

            ' Rows are loaded first so RemoveRange receives tracked entities. Ids with no stored
            ' row are ignored.
            context.ZeitraumUmsätzeBedienerSet.RemoveRange((From x In context.ZeitraumUmsätzeBedienerSet Where guids.Contains(x.ImportBedienerUID)).ToList)
        End Sub

    End Class

End Namespace
