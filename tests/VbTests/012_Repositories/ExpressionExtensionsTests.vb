Imports System.Linq.Expressions
Imports Repositories
Imports Xunit

Namespace RepositoriesTests
    Public Class ExpressionExtensionsTests
        <Fact>
        Public Sub AndAlsoAndOrElseJoinTwoLambdasIntoOneOverTheLeftParameter()
            Dim above As Expression(Of Func(Of Integer, Boolean)) = Function(x) x > 2
            Dim below As Expression(Of Func(Of Integer, Boolean)) = Function(y) y < 5

            Dim between = ExpressionExtensions.AndAlso(above, below)
            ' outside is (x > 2 And y < 5) OrElse z = 0, with every part rewritten onto above's
            ' parameter.
            Dim outside = ExpressionExtensions.OrElse(ExpressionExtensions.And(above, below), Function(z As Integer) z = 0)

            ' One lambda over the left parameter: no other parameter stays in the body.
            Assert.Same(above.Parameters(0), between.Parameters.Single())
            ' The right lambda's parameter y has been replaced in the body by x.
            Assert.DoesNotContain("y", between.Body.ToString())
            ' 2 fails x > 2 and 5 fails y < 5, so only 3 and 4 lie between.
            Assert.Equal({False, True, True, False}, {2, 3, 4, 5}.Select(between.Compile()).ToArray())
            ' 0 passes through the z = 0 branch, 1 fails both sides, 3 passes the And.
            Assert.Equal({True, False, True}, {0, 1, 3}.Select(outside.Compile()).ToArray())
        End Sub

        <Fact>
        Public Sub AndAlsoStopsAtAFalseLeftWhileAndEvaluatesBothSides()
            Dim present As Expression(Of Func(Of String, Boolean)) = Function(s) s IsNot Nothing
            Dim notEmpty As Expression(Of Func(Of String, Boolean)) = Function(t) t.Length > 0

            Assert.False(ExpressionExtensions.AndAlso(present, notEmpty).Compile()(Nothing))
            ' And evaluates both sides, so t.Length runs on Nothing and throws.
            Assert.Throws(Of NullReferenceException)(Sub() ExpressionExtensions.And(present, notEmpty).Compile()(Nothing))
            Assert.True(ExpressionExtensions.Or(present, notEmpty).Compile()("a"))
        End Sub
    End Class
End Namespace
