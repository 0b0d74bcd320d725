' Groups the bucket set, bucket and link repositories, each of which also declares its own
' ClearChanges and SaveChanges.
Imports Models.Repositories

Namespace ScrumBuckets

    Public Interface IScrumBucketUnitOfWork

        ReadOnly Property BucketSet As IBucketSetRepository
        ReadOnly Property Bucket As IBucketRepository
        ReadOnly Property BucketSetBucket As IBucketSetBucketRepository
        Sub ClearChanges()
        Sub SaveChanges()

    End Interface

End Namespace
