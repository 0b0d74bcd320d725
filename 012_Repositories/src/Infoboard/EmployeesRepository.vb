Imports Lorvator.DataModels.HumanResources

Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
    Partial Public Class EmployeesRepository
        Implements IGenericReadOnlyRepository(Of Models.Infoboard.Employee, Guid)

#Region "Private properties"

        Private _contextFactory As Func(Of Entities)

#End Region

#Region "Public methods"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then
                Throw New ArgumentNullException(NameOf(contextFactory))
            End If

            _contextFactory = contextFactory

        End Sub

        ''' <summary>
        ''' Matches on EmploymentUID and returns Nothing when no employee has that id.
        ''' </summary>
        Public Function GetItem(id As Guid) As Employee Implements IGenericReadOnlyRepository(Of Employee, Guid).GetItem
            Using context = _contextFactory.Invoke
                Return (From x In GetEmployees(context)
                        Where x.EmploymentUID = id).FirstOrDefault
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of Employee)) As IEnumerable(Of Employee) Implements IGenericReadOnlyRepository(Of Employee, Guid).GetItems
            ' A null query throws before any context is created.
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke
                ' ToList runs the query before the context is disposed. Returning the deferred
                ' query would fail once the Using block ends.
                Return GetEmployees(context).
                       Where(query.AsExpression()).
                       ToList()
            End Using
        End Function

#End Region

    End Class

End Namespace
