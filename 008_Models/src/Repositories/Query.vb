Namespace Repositories

	''' <summary>
	''' Fasst die Collection grundsätzlich als linq.Query auf. So wird Performance schonender die Where-Klausel auf die Collection angewandt.
	''' Nüchterner Daten, die nur angezeigt werden, oder für einfache Abfragen benötigt werden, 
	''' sollen grundsätzlich keine ganzen Entities sein, da dieses viele Ballast-Joins beim Laden 
	''' einnehmen. Daher gibt es für einzelne Module MiniEntities, die gezielt solche Abfragen
	''' optimieren. Diese Klasse soll das vereinfachen
	''' </summary>
	Public Class Query(Of T)
		Implements IQuery(Of T)
		''' <summary>
		''' The filter is kept as an expression tree rather than a compiled delegate, so a LINQ
		''' provider can translate it. Nothing is rejected here.
		''' </summary>
		Public Sub New(query As Expressions.Expression(Of Func(Of T, Boolean)))
			If query Is Nothing Then Throw New ArgumentNullException("query")
			Me._query = query
		End Sub
		Private _query As Expressions.Expression(Of Func(Of T, Boolean))
		''' <summary>
		''' This is private and reachable only through IQuery(Of T).
		''' </summary>
		Private Function AsExpression() As Expressions.Expression(Of Func(Of T, Boolean)) Implements IQuery(Of T).AsExpression
			Return Me._query
		End Function
	End Class


End Namespace
