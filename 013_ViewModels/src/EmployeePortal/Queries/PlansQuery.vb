' Selects one employment's plans within a date range: the constructor fixes the filter values, and
' AsExpression returns them as an expression tree for the repository to translate.
Imports System.Linq.Expressions
Imports Models.EmployeePortal
Imports Models.Repositories

Namespace EmployeePortal.Queries
	Public Class PlansQuery
		Implements IQuery(Of Plan)

		Private ReadOnly _employmentUID As Guid
		Private ReadOnly _intervalStart As Date
		Private ReadOnly _intervalEnd As Date

		Public Sub New(employmentUID As Guid, intervalStart As Date, intervalEnd As Date)

			_employmentUID = employmentUID
			_intervalStart = intervalStart
			_intervalEnd = intervalEnd

		End Sub

		Public Function AsExpression() As Expression(Of Func(Of Plan, Boolean)) Implements IQuery(Of Plan).AsExpression

			' Both bounds are inclusive full Date comparisons.
			Return Function(x) x.EmploymentUID = _employmentUID AndAlso x.Day >= _intervalStart AndAlso x.Day <= _intervalEnd

		End Function

	End Class
End Namespace
