' Builds a filter expression that selects booking templates whose set is in the given list and
' whose visibility does not exceed the requested level.
Imports System.Linq.Expressions
Imports Models.Cashbook
Imports Models.Repositories
Imports HumanResourcesEnums

Namespace Cashbook
  Public Class DefaultTemplatesQuery
    Implements IQuery(Of BookingTemplate)

    Private _sets As IEnumerable(Of Guid)
    Private _visibility As Sichtbarkeitslevel

    Public Sub New(sets As IEnumerable(Of Guid), visibility As Sichtbarkeitslevel)
      ' A null list is replaced by an empty one, so the filter then matches no template.
      _sets = If(sets, New Guid() {})
      _visibility = visibility
    End Sub

    Public Function AsExpression() As Expression(Of Func(Of BookingTemplate, Boolean)) Implements IQuery(Of BookingTemplate).AsExpression
      Return Function(x) _sets.Contains(x.SetUID) AndAlso x.Visibility <= _visibility
    End Function
  End Class
End Namespace
