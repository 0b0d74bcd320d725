' Selects one employment's wishes whose Day lies inside a date range, returning the filter as an
' expression tree so the repository can translate it.
Imports System.Linq.Expressions
Imports Models.EmployeePortal
Imports Models.Repositories

Namespace EmployeePortal.Queries
	Public Class WishesQuery
		Implements IQuery(Of Wish)

		Private ReadOnly _employmentUID As Guid
		Private ReadOnly _intervalStart As Date
		Private ReadOnly _intervalEnd As Date

		Public Sub New(employmentUID As Guid, intervalStart As Date, intervalEnd As Date)

			_employmentUID = employmentUID
			_intervalStart = intervalStart
			_intervalEnd = intervalEnd

		End Sub

		Public Function AsExpression() As Expression(Of Func(Of Wish, Boolean)) Implements IQuery(Of Wish).AsExpression

			' Both bounds are inclusive, so an end before the start matches nothing.
			Return Function(wish) wish.Day >= _intervalStart AndAlso wish.Day <= _intervalEnd AndAlso wish.EmploymentUID = _employmentUID

		End Function

	End Class
End Namespace
