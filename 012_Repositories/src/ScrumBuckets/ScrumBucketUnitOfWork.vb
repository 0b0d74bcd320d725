' Groups the bucket, bucket-set and bucket-set-bucket repositories so that their pending changes
' are committed together. All three share one context factory. SaveChanges has each repository
' stage its work in a single context, commits once, and only then clears every repository's
' pending state.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.Repositories
Imports Models.ScrumBuckets

Namespace ScrumBuckets
Public Class ScrumBucketUnitOfWork
	Implements IScrumBucketUnitOfWork

#Region " Fields "

	Private _bucketSet As BucketSetRepository
	Private _bucket As BucketRepository
	Private _bucketSetBucket As BucketSetBucketRepository
	Private _contextFactory As Func(Of Entities)

#End Region

#Region " Public Properties "

	Public ReadOnly Property BucketSet As IBucketSetRepository Implements IScrumBucketUnitOfWork.BucketSet
		Get
			Return _bucketSet
		End Get
	End Property

	Public ReadOnly Property Bucket As IBucketRepository Implements IScrumBucketUnitOfWork.Bucket
		Get
			Return _bucket
		End Get
	End Property

	Public ReadOnly Property BucketSetBucket As IBucketSetBucketRepository Implements IScrumBucketUnitOfWork.BucketSetBucket
		Get
			Return _bucketSetBucket
		End Get
	End Property

#End Region

#Region " Constructor "

	Public Sub New(ContextFactory As Func(Of Entities))
		If (ContextFactory Is Nothing) Then Throw New ArgumentNullException("ContextFactory")

		Me._contextFactory = ContextFactory

		Me._bucketSet = New BucketSetRepository(ContextFactory)
		Me._bucket = New BucketRepository(ContextFactory)
		Me._bucketSetBucket = New BucketSetBucketRepository(ContextFactory)
	End Sub

#End Region

#Region " Public Methods "

	Public Sub ClearChanges() Implements IScrumBucketUnitOfWork.ClearChanges
		Me._bucket.ClearChanges()
		Me._bucketSet.ClearChanges()
		Me._bucketSetBucket.ClearChanges()
	End Sub

	Public Sub SaveChanges() Implements IScrumBucketUnitOfWork.SaveChanges
		Using context = Me._contextFactory.Invoke()
			context.Database.Connection.Open()
			' Staging order is buckets, then bucket sets, then links, and all of it goes into one
			' context.SaveChanges call.
			Me._bucket.SaveChanges(context)
			Me._bucketSet.SaveChanges(context)
			Me._bucketSetBucket.SaveChanges(context)
			context.SaveChanges()
			' This step is skipped if the commit throws, so every repository keeps its pending
			' changes.
			ClearChanges()
		End Using
	End Sub

#End Region

End Class
End Namespace
