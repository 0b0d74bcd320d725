Imports System.Linq.Expressions
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard.Queries

    ''' <summary>
    ''' The active login codes equal to the entered code.
    ''' </summary>
    Public Class SearchLoginCodeQuery
        Implements IQuery(Of LoginCode)

        Private _code As String

        Public Sub New(code As String)
            _code = code
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of LoginCode, Boolean)) Implements IQuery(Of LoginCode).AsExpression
            ' The code is stored as entered, with no trimming. An inactive code never matches even
            ' when its Code equals the entry.
            Return Function(x) x.IsActive AndAlso x.Code = _code
        End Function

    End Class

End Namespace
