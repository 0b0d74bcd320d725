' Links buckets to bucket sets; links are only added or deleted, with no MarkAsChanged, and are
' read for one set or several sets.
Namespace ScrumBuckets
    Public Interface IBucketSetBucketRepository
        Sub Add(bucketSetBucket As BucketSetBucket)
        Sub Delete(bucketSetBucket As BucketSetBucket)
        Sub ClearChanges()
        Sub SaveChanges()
        Function GetBucketSetBuckets(BucketSetUID As Guid) As IEnumerable(Of BucketSetBucket)

        Function GetBucketSetBuckets(setIds As IEnumerable(Of Guid)) As IEnumerable(Of BucketSetBucket)

    End Interface
End Namespace
