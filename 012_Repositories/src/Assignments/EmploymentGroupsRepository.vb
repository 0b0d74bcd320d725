' Reads employment groups through a fresh context from the injected factory, projecting each
' stored row into an EmploymentGroup and hiding deleted groups unless the caller asks for them.
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Assignment

Namespace Assignments

    Public Class EmploymentGroupsRepository
        Implements IEmploymentGroupsRepository

        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Function GetGroups(Optional ByVal includeDeleted As Boolean = False) As IEnumerable(Of EmploymentGroup) _
            Implements IEmploymentGroupsRepository.GetGroups
            Using context = _contextFactory()
                ' ToList runs the query inside the Using block, so rows are read while the context
                ' is still open; the deleted filter becomes part of that same query.
                Return GetGroups(context).Where(Function(group) includeDeleted OrElse Not group.IsDeleted).ToList()
            End Using
        End Function

        ''' <summary>
        ''' Returns an unexecuted projection tied to the given context, so callers must enumerate it
        ''' before that context is disposed.
        ''' </summary>
        Private Function GetGroups(context As Entities) As IQueryable(Of EmploymentGroup)
            Return context.FST_MitarbeitergruppenSet.Select(
                Function(group) New EmploymentGroup() With {
                    .GroupUID = group.MitarbeitergruppeUID,
                    .IsDeleted = group.Storno,
                    .Name = group.Bezeichnung,
                    .SortId = group.SortId
                })
        End Function
    End Class

End Namespace
