' Keeps pending inserts and deletions of bucket-to-set assignments in memory and writes them
' through an Entity Framework context only when saved. Add and Delete just record changes.
' SaveChanges(context) queues removals and then inserts on a given context. The parameterless
' SaveChanges also opens its own context, commits, and clears the pending changes. Reads map
' stored rows to BucketSetBucket objects inside a fresh context.
Imports Models.ScrumBuckets
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Namespace ScrumBuckets
    Public Class BucketSetBucketRepository
        Implements IBucketSetBucketRepository

        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' The factory is invoked once per save and once per read, so each operation disposes its
        ''' own context.
        ''' </summary>
        Public Sub New(ContextFactory As Func(Of Entities))
            If ContextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(ContextFactory))
            _contextFactory = ContextFactory
        End Sub

        Private _newSets As New HashSet(Of BucketSetBucket)

        Public Sub Add(bucketSetBucket As BucketSetBucket) Implements IBucketSetBucketRepository.Add
            If bucketSetBucket IsNot Nothing Then
                If Not _newSets.Contains(bucketSetBucket) Then _newSets.Add(bucketSetBucket)
            End If
        End Sub
        Private _deletedSets As New HashSet(Of Guid)

        Public Sub Delete(bucketSetBucket As BucketSetBucket) Implements IBucketSetBucketRepository.Delete
            If bucketSetBucket IsNot Nothing Then
                ' Deleting an item that is still pending insert only cancels that insert and never
                ' touches the database. For example, Add(x) followed by Delete(x) leaves both
                ' pending sets empty.
                If _newSets.Contains(bucketSetBucket) Then
                    _newSets.Remove(bucketSetBucket)
                Else
                    _deletedSets.Add(bucketSetBucket.BucketSetBucketUID)
                End If
            End If
        End Sub

        Public Sub ClearChanges() Implements IBucketSetBucketRepository.ClearChanges
            _newSets.Clear()
            _deletedSets.Clear()
        End Sub

        Public Sub SaveChanges() Implements IBucketSetBucketRepository.SaveChanges
            Using db = _contextFactory.Invoke
                db.Database.Connection.Open()
                SaveChanges(db)
                db.SaveChanges
                ' This runs only after the commit succeeds, so a failed save keeps the pending
                ' changes for a retry.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' This does not commit or clear, so the caller must call SaveChanges on the context and
        ''' then ClearChanges.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _deletedSets.Count > 0 Then SaveDeletedSets(context)
            If _newSets.Count > 0 Then SaveNewSets(context)
        End Sub

        Private Sub SaveNewSets(context As Entities)
            ' BucketSetUID maps to SetUID, and BucketSetBucketUID maps to ZuweisungUID.
            Dim ents = _newSets.Select(Function(x) New BucketSetBuckets With {.BucketUID = x.BucketUID, .SetUID = x.BucketSetUID, .ZuweisungUID = x.BucketSetBucketUID})
            context.BucketSetBuckets.AddRange(ents)
        End Sub
        Private Sub SaveDeletedSets(context As Entities)

            ' Queued UIDs that have no matching row remove nothing.
            context.BucketSetBuckets.RemoveRange(
                    (From s In context.BucketSetBuckets Where _deletedSets.Contains(s.ZuweisungUID)))
        End Sub

        Public Function GetBucketSetBucketUIDs(BucketSetUID As Guid) As IEnumerable(Of BucketSetBucket)
            Return GetAssignments(Function(x) x.SetUID = BucketSetUID)
        End Function

        Public Function GetBucketSetBuckets(BucketSetUID As System.Guid) As System.Collections.Generic.IEnumerable(Of BucketSetBucket) Implements IBucketSetBucketRepository.GetBucketSetBuckets
            Return GetBucketSetBucketUIDs(BucketSetUID)
        End Function
        Public Function GetBucketSetBuckets(setIds As IEnumerable(Of Guid)) As IEnumerable(Of BucketSetBucket) Implements IBucketSetBucketRepository.GetBucketSetBuckets
            Return GetAssignments(Function(x) setIds.Contains(x.SetUID))
        End Function

        Private Function GetAssignments(query As Expressions.Expression(Of Func(Of BucketSetBuckets, Boolean))) As IEnumerable(Of BucketSetBucket)
            Using dbContext = _contextFactory.Invoke
                dbContext.SetAsReadOnly()
                dbContext.Database.Connection.Open()
                ' ToList loads the results before the Using block disposes the context that the
                ' query depends on.
                Return (From x In dbContext.BucketSetBuckets.Where(query) Select New BucketSetBucket With {.BucketSetBucketUID = x.ZuweisungUID, .BucketSetUID = x.SetUID, .BucketUID = x.BucketUID}).ToList
            End Using
        End Function
    End Class
End Namespace
