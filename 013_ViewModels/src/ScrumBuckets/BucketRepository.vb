' Three query objects hand a repository a LINQ predicate through AsExpression: one matches every
' bucket set, one matches every bucket, and one matches only buckets whose BucketUID is in a
' supplied id list.
Namespace ScrumBuckets
    Public Class BucketSetsQuery
        Implements Models.Repositories.IQuery(Of Models.ScrumBuckets.BucketSet)
        Public Function AsExpression() As Linq.Expressions.Expression(Of Func(Of Models.ScrumBuckets.BucketSet, Boolean)) Implements Models.Repositories.IQuery(Of Models.ScrumBuckets.BucketSet).AsExpression
            Return Function(x) True
        End Function
    End Class

    Public Class BucketsQuery
        Implements Models.Repositories.IQuery(Of Models.ScrumBuckets.Bucket)
        Private _ids As IEnumerable(Of Guid)
        Public Sub New(BucketIds As IEnumerable(Of Guid))
            ' A null id list becomes an empty array, so the predicate matches no bucket rather
            ' than failing.
            _ids = If(BucketIds, New Guid() {})
        End Sub
        Public Function AsExpression() As Linq.Expressions.Expression(Of Func(Of Models.ScrumBuckets.Bucket, Boolean)) Implements Models.Repositories.IQuery(Of Models.ScrumBuckets.Bucket).AsExpression
            ' The expression captures _ids itself, so a lazy sequence is enumerated when the
            ' predicate is evaluated or translated, not at construction.
            Return Function(s) _ids.Contains(s.BucketUID)
        End Function
    End Class

    Public Class BucketsAllQuery
        Implements Models.Repositories.IQuery(Of Models.ScrumBuckets.Bucket)

        Public Function AsExpression() As Linq.Expressions.Expression(Of Func(Of Models.ScrumBuckets.Bucket, Boolean)) Implements Models.Repositories.IQuery(Of Models.ScrumBuckets.Bucket).AsExpression
            Return Function(s) True
        End Function
    End Class

End Namespace
