Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Repositories

Namespace Feeds.Queries
    ''' <summary>
    ''' The feed receivers that address the employment itself or one of its teams.
    ''' </summary>
    Public Class GetEmploymentFeedReceiversQuery
        Implements IQuery(Of Receiver)

        Private _employmentUID As Guid
        Private _teams As IEnumerable(Of Guid)

        Public Sub New(employmentUID As Guid, teams As IEnumerable(Of Guid))
            _employmentUID = employmentUID
            ' Nothing becomes an empty list, which leaves only receivers that name the employment
            ' directly. The list is copied here, so later changes to the source are not seen.
            _teams = If(teams, New Guid() {}).ToList()
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Receiver, Boolean)) Implements IQuery(Of Receiver).AsExpression
            ' Only receiver rows of the feed link type are considered. A row matches when it names
            ' the employment or any of its teams.
            Return Function(x) x.LinkType = EmpfängerLinkTypen.Feed AndAlso (x.ReceiverUID = _employmentUID OrElse _teams.Contains(x.ReceiverUID))
        End Function
    End Class
End Namespace
