' Builds filter predicates as expression trees for bucket and bucket set entities. Each class
' keeps the filter values given to its constructor and returns them inside a lambda from
' AsExpression. SetBucketsQuery matches buckets by ID list and link type. BucketSetsQuery matches
' sets by business and department ID lists. The collections are held by reference and read only
' when the expression is evaluated.
Imports Models
Imports Models.Repositories
Imports Models.ScrumBuckets

Namespace Solrotro.Queries
    Public Class SetBucketsQuery
        Implements IQuery(Of Bucket)

        Private _bucketIds As IEnumerable(Of Guid)

        Private _linkTyp As HumanResourcesEnums.ScrumBucketLinkTypen

        Public Sub New(BucketIds As IEnumerable(Of Guid), LinkTyp As HumanResourcesEnums.ScrumBucketLinkTypen)
            _bucketIds = BucketIds
            _linkTyp = LinkTyp
        End Sub

        Public Function AsExpression() As Expressions.Expression(Of Func(Of Bucket, Boolean)) Implements IQuery(Of Bucket).AsExpression
            ' Both conditions must hold. A bucket whose ID is in the list but has a different link
            ' type is excluded.
            Return Function(s) _bucketIds.Contains(s.BucketUID) AndAlso s.LinkTyp = _linkTyp
        End Function
    End Class


    Public Class BucketSetsQuery
        Implements IQuery(Of Models.ScrumBuckets.BucketSet)

        Private _businessIds As IEnumerable(Of Guid)
        Private _departmentIds As IEnumerable(Of Guid)

        Public Sub New(BusinessIds As IEnumerable(Of Guid), DepartmentIds As IEnumerable(Of Guid))
            _businessIds = BusinessIds
            _departmentIds = DepartmentIds
        End Sub

        Public Function AsExpression() As Expressions.Expression(Of Func(Of Models.ScrumBuckets.BucketSet, Boolean)) Implements IQuery(Of Models.ScrumBuckets.BucketSet).AsExpression
            ' Guid.Empty on the set acts as a wildcard for that dimension. For example, with
            ' business list {A}, a set with BusinessUID A and an empty DepartmentUID matches, but
            ' a set with BusinessUID B does not.
            Return Function(s) (s.BusinessUID = Guid.Empty OrElse _businessIds.Contains(s.BusinessUID)) AndAlso (s.DepartmentUID = Guid.Empty OrElse _departmentIds.Contains(s.DepartmentUID))
        End Function
    End Class
End Namespace
