Imports System.Linq.Expressions
Imports Models.Employees
Imports Models.Repositories

Namespace Absences
  ''' <summary>
  ''' The employments absences can be copied between: those of the given business that are not
  ''' deleted.
  ''' </summary>
  Public Class CopyAbsencesEmploymentQuery
    Implements IQuery(Of Employment)

    Private _business As Guid

    Public Sub New(business As Guid)
      _business = business
    End Sub

    Public Function AsExpression() As Expression(Of Func(Of Employment, Boolean)) Implements IQuery(Of Employment).AsExpression
      Return Function(x) x.DefaultBusiness = _business AndAlso Not x.IsDeleted
    End Function
  End Class
End Namespace
