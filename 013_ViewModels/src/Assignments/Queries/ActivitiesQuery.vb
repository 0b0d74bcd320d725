' Builds a filter expression over activities: an activity passes when at least one of its
' assignments fits both the business and the department id sets, and a Guid.Empty on an assignment
' field matches any set.
Imports System.Linq.Expressions
Imports Models.Assignment
Imports Models.Repositories
Imports Models.Organization
Imports Activity = Models.Assignment.Activity

Namespace Assignments.Queries
Public Class ActivitiesQuery
    Implements IQuery(Of Activity)

    Private _businesses As IEnumerable(Of Guid)
    Private _departments As IEnumerable(Of Guid)

    Public Function AsExpression() As Expression(Of Func(Of Activity, Boolean)) Implements IQuery(Of Activity).AsExpression
        Return Function(x As Activity) x.Assignments.Where(Function(ass) (ass.BusinessUID = Guid.Empty OrElse _businesses.Contains(ass.BusinessUID)) AndAlso (ass.DepartmentUID = Guid.Empty OrElse _departments.Contains(ass.DepartmentUID))).Count() > 0
    End Function


    Public Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid))
        ' Null inputs become empty lists, and ToList takes a copy at construction; with an empty
        ' set, only assignments holding Guid.Empty for that field can qualify.
        _businesses = If(businesses, New Guid() {}).ToList()
        _departments = If(departments, New Guid() {}).ToList()
    End Sub
End Class
End Namespace
