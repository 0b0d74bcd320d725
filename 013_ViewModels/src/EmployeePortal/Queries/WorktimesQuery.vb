' Selects one employment's worktimes within a date range, leaving out deleted entries and breaks;
' the constructor captures the values, and AsExpression returns the predicate as an expression
' tree.
Imports System.Linq.Expressions
Imports Models.EmployeePortal
Imports Models.Repositories

Namespace EmployeePortal.Queries
	Public Class WorktimesQuery
		Implements IQuery(Of Worktime)

		Private ReadOnly _startDate As Date
		Private ReadOnly _endDate As Date
		Private ReadOnly _employmentUID As Guid

		''' <summary>
		''' The dates come first here, unlike the plans and wishes queries, which take the
		''' employment first.
		''' </summary>
		Public Sub New(startDate As Date, endDate As Date, employmentUID As Guid)

			_startDate = startDate
			_endDate = endDate
			_employmentUID = employmentUID

		End Sub

		Public Function AsExpression() As Expression(Of Func(Of Worktime, Boolean)) Implements IQuery(Of Worktime).AsExpression

			Return Function(worktime) worktime.Day >= _startDate _
										AndAlso worktime.Day <= _endDate _
										AndAlso worktime.EmploymentUID = _employmentUID _
										AndAlso worktime.IsDeleted = False _
										AndAlso worktime.IsBreak = False

		End Function

	End Class
End Namespace
