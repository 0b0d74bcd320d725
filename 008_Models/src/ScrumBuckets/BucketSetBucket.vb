' Links one bucket to one bucket set by identifiers.
Namespace ScrumBuckets
    Public Class BucketSetBucket
        Public Property BucketSetBucketUID As Guid
        Public Property BucketSetUID As Guid
        Public Property BucketUID As Guid
    End Class
End Namespace
