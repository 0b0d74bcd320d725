''' <summary>
''' Joins one BucketSets record to one Buckets record, with its own ZuweisungUID key next to the
''' SetUID and BucketUID values.
''' </summary>
Public Class BucketSetBuckets

#Region "Properties"

    Public Property ZuweisungUID As Guid

#End Region

#Region "Informationen"

    Public Property SetUID As Guid
    Public Property BucketUID As Guid

#End Region

#Region "Abhängigkeiten"

    Public Overridable Property Buckets As Buckets

    Public Overridable Property BucketSets As BucketSets

#End Region

End Class
