Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Repositories
Imports Models.SimpleList

Namespace SimpleLists.Queries

    ''' <summary>
    ''' The simple lists linked to one object.
    ''' </summary>
    Public Class LinkedSimpleListQuery
        Implements IQuery(Of SimpleList)

        Private _linkTyp As SimpleListLinkTypen
        Private _linkUID As Guid

        ''' <summary>
        ''' The fields are assigned only here, so each query object keeps one fixed link type and
        ''' link id.
        ''' </summary>
        Public Sub New(linkTyp As SimpleListLinkTypen, linkUID As Guid)
            _linkTyp = linkTyp
            _linkUID = linkUID
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of SimpleList, Boolean)) Implements IQuery(Of SimpleList).AsExpression
            ' A list matches only when both its link type and its link id equal the stored values.
            Return Function(x) x.LinkTyp = _linkTyp AndAlso x.LinkUID = _linkUID
        End Function

    End Class

End Namespace
