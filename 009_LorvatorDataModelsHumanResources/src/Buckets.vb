''' <summary>
''' Stores one bucket with a LinkTyp and LinkUID pair, display fields and Info text. Its
''' BucketSetBuckets collection is empty when the object is created and lists the BucketSets rows
''' the bucket belongs to.
''' </summary>
Public Class Buckets

#Region "Properties"

    Public Property BucketUID As Guid

#End Region

#Region "Informationen"

    Public Property LinkTyp As Integer
    Public Property LinkUID As Guid

    Public Property Bezeichnung As String
    Public Property Kürzel As String

    Public Property SortId As Integer

    Public Property Farbe As Integer

    Public Property Info As String

#End Region

#Region "Künstliche Objekte"

    Public Overridable Property BucketSetBuckets As ICollection(Of BucketSetBuckets) = New HashSet(Of BucketSetBuckets)

#End Region

End Class
