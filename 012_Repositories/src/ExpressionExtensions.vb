' Combines two predicate-style lambdas of the same delegate type into one lambda, joining their
' bodies with And, AndAlso, Or or OrElse. Each combinator uses SubstExpressionVisitor to rewrite
' the right lambda so it refers to the left lambda's parameter. It then wraps both bodies in a new
' lambda over that single parameter. Example: x => x.A > 1 combined by AndAlso with y => y.B = 2
' yields x => x.A > 1 AndAlso x.B = 2.
Imports System.Collections.Generic
Imports System.Linq.Expressions

Public Module ExpressionExtensions

    ''' <summary>
    ''' Hilfs-Klasse zum Zusammenführen von Lambdas (Inlining)
    ''' </summary>
    Private Class SubstExpressionVisitor
        Inherits ExpressionVisitor
        ''' <summary>
        ''' Maps each parameter to be replaced onto its replacement. Keys match by reference, so
        ''' only the exact ParameterExpression object of the right lambda is swapped.
        ''' </summary>
        Public subst As New Dictionary(Of Expression, Expression)()

        Protected Overrides Function VisitParameter(ByVal node As ParameterExpression) As Expression
            Dim newValue As Expression = Nothing
            ' Parameters not in the map, such as those of nested lambdas, are returned unchanged.
            If subst.TryGetValue(node, newValue) Then Return newValue
            Return node
        End Function
    End Class

    <System.Runtime.CompilerServices.Extension>
    Public Function [AndAlso](Of TDelegate)(ByVal left As Expression(Of TDelegate), ByVal right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        ' Both lambdas need at least one parameter. The result lambda declares only this one, so
        ' TDelegate must take exactly one argument or Expression.Lambda throws.
        Dim p = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        visitor.subst(right.Parameters(0)) = p

        Dim body = Expression.AndAlso(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, p)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function [And](Of TDelegate)(ByVal left As Expression(Of TDelegate), ByVal right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        Dim p = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        visitor.subst(right.Parameters(0)) = p

        ' Unlike Expression.AndAlso, Expression.And evaluates both sides; the same holds for Or
        ' versus OrElse.
        Dim body = Expression.And(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, p)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function [OrElse](Of TDelegate)(ByVal left As Expression(Of TDelegate), ByVal right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        Dim p = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        visitor.subst(right.Parameters(0)) = p

        Dim body = Expression.OrElse(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, p)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function [Or](Of TDelegate)(ByVal left As Expression(Of TDelegate), ByVal right As Expression(Of TDelegate)) As Expression(Of TDelegate)
        Dim p = left.Parameters(0)
        Dim visitor = New SubstExpressionVisitor()
        visitor.subst(right.Parameters(0)) = p

        Dim body = Expression.Or(left.Body, visitor.Visit(right.Body))
        Return Expression.Lambda(Of TDelegate)(body, p)
    End Function

End Module
