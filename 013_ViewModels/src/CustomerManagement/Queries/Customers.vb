' Three query classes each capture one Guid when constructed and return a predicate that keeps
' only the records carrying that Guid: deliveries by customer, and project participants or
' partners by project. The predicate is returned as an expression tree rather than a compiled
' delegate, so a consumer of the query interface can inspect or translate it as well as run it.
Namespace CustomerManagement.Queries
Public Class CustomerDeliveriesQuery
    Implements Models.Repositories.IQuery(Of Models.CustomerManagement.DeliveryInfo)

    ''' <summary>
    ''' Assigned only in the constructor, so each instance always filters on the same customer.
    ''' </summary>
    Private _customerUID As System.Guid

    Public Sub New(ByVal customerUID As Guid)
        _customerUID = customerUID
    End Sub

    Public Function AsExpression() As System.Linq.Expressions.Expression(Of System.Func(Of Models.CustomerManagement.DeliveryInfo, Boolean)) Implements Models.Repositories.IQuery(Of Models.CustomerManagement.DeliveryInfo).AsExpression
        ' The lambda reads this instance's field, and a DeliveryInfo passes only when its
        ' CustomerUID is equal to it.
        Return Function(x) x.CustomerUID = _customerUID
    End Function
End Class

Public Class ProjectParticipantsQuery
    Implements Models.Repositories.IQuery(Of Models.CustomerManagement.CustomerProjectParticipant)

    Private _projectUID As System.Guid

    Public Sub New(ByVal projectUID As Guid)
        _projectUID = projectUID
    End Sub

    Public Function AsExpression() As System.Linq.Expressions.Expression(Of System.Func(Of Models.CustomerManagement.CustomerProjectParticipant, Boolean)) Implements Models.Repositories.IQuery(Of Models.CustomerManagement.CustomerProjectParticipant).AsExpression
        ' Filters by project rather than by customer, so every participant of the project passes
        ' whichever customer it belongs to.
        Return Function(x) x.ProjectUID = _projectUID
    End Function
End Class

Public Class ProjectPartnersQuery
    Implements Models.Repositories.IQuery(Of Models.CustomerManagement.CustomerProjectPartner)

    Private _projectUID As System.Guid

    Public Sub New(ByVal projectUID As Guid)
        _projectUID = projectUID
    End Sub

    Public Function AsExpression() As System.Linq.Expressions.Expression(Of System.Func(Of Models.CustomerManagement.CustomerProjectPartner, Boolean)) Implements Models.Repositories.IQuery(Of Models.CustomerManagement.CustomerProjectPartner).AsExpression
        ' Applies the same equality test on ProjectUID as the participants query, but to partner
        ' records.
        Return Function(x) x.ProjectUID = _projectUID
    End Function
End Class
End Namespace
