' Selects non-deleted wish types that are available to any of the given businesses, returned as an
' expression tree for repository querying.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Linq.Expressions
Imports Models.Repositories
Imports Models.Wishes

Namespace EmployeePortal.Queries
	Public Class WishTypesQuery
		Implements IQuery(Of WishType)

		Private ReadOnly _businesses As IEnumerable(Of Guid)

		Public Sub New(businesses As IEnumerable(Of Guid))

			' Null becomes an empty list, and ToList takes a snapshot that is enumerated only
			' once.
			_businesses = If(businesses, {}).ToList()

		End Sub

		Public Function AsExpression() As Expression(Of Func(Of WishType, Boolean)) Implements IQuery(Of WishType).AsExpression

			' Guid.Empty in a type's Businesses matches every caller, even when no businesses are
			' given.
			Return Function(type) _
				(type.Businesses.Contains(Guid.Empty) OrElse type.Businesses.Any AndAlso type.Businesses.Any(Function(id) _businesses.Contains(id))) _
					AndAlso type.IsDeleted = False

		End Function

	End Class
End Namespace
