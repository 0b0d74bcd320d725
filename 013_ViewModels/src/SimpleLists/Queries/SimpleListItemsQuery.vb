Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Repositories
Imports Models.SimpleList

Namespace SimpleLists.Queries

    ''' <summary>
    ''' The items of one simple list; done items only when they are to be shown.
    ''' </summary>
    Public Class SimpleListItemsQuery
        Implements IQuery(Of SimpleListItem)

        Private _listUID As Guid
        Private _showCompleted As Boolean

        Public Sub New(listUID As Guid, showCompleted As Boolean)
            _listUID = listUID
            _showCompleted = showCompleted
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of SimpleListItem, Boolean)) Implements IQuery(Of SimpleListItem).AsExpression
            Return Function(x) x.SimpleListUID = _listUID AndAlso (_showCompleted OrElse x.State <> SimpleListItemStatus.Erledigt)
        End Function

    End Class

End Namespace
