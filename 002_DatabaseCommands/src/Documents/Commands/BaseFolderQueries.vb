Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Models.Documents
Imports Models.Repositories

Namespace Documents.Commands

    ''' <summary>
    ''' The base folders that the given function is assigned to.
    ''' </summary>
    Public Class GetBaseFoldersByFunctionQuery
        Implements IQuery(Of BaseFolder)

        Private _function As BasisordnerFunktionen

        Public Sub New(ByVal assignedFunction As BasisordnerFunktionen)
            _function = assignedFunction
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of BaseFolder, Boolean)) Implements IQuery(Of BaseFolder).AsExpression
            ' The filter is returned as an expression tree, not as a compiled delegate, so a
            ' caller can pass it to a LINQ provider or compile it. The lambda reads the function
            ' stored at construction.
            Return Function(x) x.AssignedFunctions.Any(Function(f) f = _function)
        End Function

    End Class

    ''' <summary>
    ''' The base folders with the given ids; Nothing matches none.
    ''' </summary>
    Public Class GetBasefoldersByIdsQuery
        Implements IQuery(Of BaseFolder)

        Private _ids As List(Of Guid)

        Public Sub New(ByVal ids As IEnumerable(Of Guid))
            ' Nothing becomes an empty list, so Contains below finds no id and the query matches
            ' no folder instead of throwing. ToList also fixes the ids at construction, so later
            ' changes to the passed sequence do not alter the filter.
            _ids = If(ids, Enumerable.Empty(Of Guid)()).ToList
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of BaseFolder, Boolean)) Implements IQuery(Of BaseFolder).AsExpression
            ' A folder matches once however often its id appears, so duplicate ids are harmless.
            Return Function(x) _ids.Contains(x.BaseFolderUID)
        End Function

    End Class

    ''' <summary>
    ''' The base folder with the given id.
    ''' </summary>
    Public Class GetBaseFolderByIdQuery
        Implements IQuery(Of BaseFolder)

        Private _id As Guid

        Public Sub New(ByVal id As Guid)
            _id = id
        End Sub

        Public Function AsExpression() As Expression(Of Func(Of BaseFolder, Boolean)) Implements IQuery(Of BaseFolder).AsExpression
            ' Equality on the unique id yields at most the one folder with that id.
            Return Function(x) x.BaseFolderUID = _id
        End Function

    End Class

End Namespace
