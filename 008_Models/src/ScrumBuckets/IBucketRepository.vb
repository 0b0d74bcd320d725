' Declares staging and saving of buckets, read either by a list of ids or by an IQuery filter.
Imports Models.Repositories

Namespace ScrumBuckets
    Public Interface IBucketRepository
        Sub Add(bucket As Bucket)
        Sub Delete(bucket As Bucket)
        Sub MarkAsChanged(bucket As Bucket)
        Sub ClearChanges()
        Sub SaveChanges()
        Function GetBuckets(ids As IEnumerable(Of Guid)) As IList(Of Bucket)

        Function GetBuckets(Query As IQuery(Of Bucket)) As IEnumerable(Of Bucket)

    End Interface
End Namespace
