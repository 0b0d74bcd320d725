' Joins two lambda expressions of one delegate type into a single lambda whose body combines both
' bodies with AndAlso, And, OrElse or Or. Each function first rebinds the right lambda's first
' parameter to the left's through SubstExpressionVisitor, since the two lambdas own separate
' ParameterExpression objects.
Imports System.Linq.Expressions

Public Module ExpressionExtensions

    Public Function [AndAlso](Of TDelegate)(left As Expression(Of TDelegate), right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        Dim param = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        ' Without this mapping the new body would use a parameter that the new lambda does not
        ' declare. With it, x => x.A > 0 and y => y.B < 5 become x => x.A > 0 AndAlso x.B < 5.
        visitor.subst(right.Parameters(0)) = param

        Dim body = Expression.AndAlso(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, param)
    End Function

    Public Function [And](Of TDelegate)(left As Expression(Of TDelegate), right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        Dim param = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        visitor.subst(right.Parameters(0)) = param

        ' Expression.And evaluates both sides, so for Boolean operands it is a logical And without
        ' short-circuiting.
        Dim body = Expression.And(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, param)
    End Function

    Public Function [OrElse](Of TDelegate)(left As Expression(Of TDelegate), right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        Dim param = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        visitor.subst(right.Parameters(0)) = param

        Dim body = Expression.OrElse(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, param)
    End Function

    Public Function [Or](Of TDelegate)(left As Expression(Of TDelegate), right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        Dim param = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        visitor.subst(right.Parameters(0)) = param

        Dim body = Expression.Or(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, param)
    End Function

    Private Class SubstExpressionVisitor
        Inherits ExpressionVisitor

        Public subst As New Dictionary(Of Expression, Expression)()

        Protected Overrides Function VisitParameter(node As ParameterExpression) As Expression
            Dim newValue As Expression = Nothing
            ' A parameter found in the map is swapped for its replacement, and any other parameter
            ' is returned unchanged.
            If subst.TryGetValue(node, newValue) Then
                Return newValue
            End If
            Return node
        End Function
    End Class

End Module
