Imports System.Linq.Expressions
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard.Queries

    ''' <summary>
    ''' The employees of the chosen businesses and departments who are employed on the day.
    ''' </summary>
    Public Class EmployeesQuery
        Implements IQuery(Of Employee)

        Private _businesses As IEnumerable(Of Guid)
        Private _departments As IEnumerable(Of Guid)
        Private _day As Date

        Public Sub New(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), day As Date)
            ' Copied to lists once. Nothing becomes an empty list, which matches no employee.
            _businesses = If(businesses, {}).ToList()
            _departments = If(departments, {}).ToList()
            ' The time of day is dropped, so the bounds compare against midnight of the day.
            _day = day.Date
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of Employee, Boolean)) Implements IQuery(Of Employee).AsExpression
            ' EmployedFrom and EmployedTo are inclusive, and Nothing leaves that side open; day 10
            ' matches From 10 and To 10. Deleted employees or employments never match.
            Return Function(x) _businesses.Contains(x.BusinessUID) AndAlso _departments.Contains(x.DepartmentUID) AndAlso
                               Not x.IsEmployeeDeleted AndAlso Not x.IsEmploymentDeleted AndAlso
                               (x.EmployedFrom Is Nothing OrElse x.EmployedFrom <= _day) AndAlso (x.EmployedTo Is Nothing OrElse x.EmployedTo >= _day)
        End Function

    End Class

End Namespace
