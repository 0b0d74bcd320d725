' Declares staging and saving of bucket sets, read through an IQuery filter.
Imports Models.Repositories

Namespace ScrumBuckets
    Public Interface IBucketSetRepository
        Sub Add(bucketSet As BucketSet)
        Sub Delete(bucketSet As BucketSet)
        Sub MarkAsChanged(bucketSet As BucketSet)
        Sub ClearChanges()
        Sub SaveChanges()
        Function GetBucketSets(Query As IQuery(Of BucketSet)) As IList(Of BucketSet)

    End Interface
End Namespace
