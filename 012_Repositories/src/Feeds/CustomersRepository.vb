' Reads customers through a read-only repository, projecting each KundenSet row to a Customer that
' carries its KundeUID and Bezeichnung. Every public call builds a fresh context from the injected
' factory, runs one query through the shared GetCustomers projection, and disposes the context
' before returning.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models.Feeds
Imports Models.Repositories

Namespace Feeds
Public Class CustomersRepository
    Implements IGenericReadOnlyRepository(Of Customer, Guid)

#Region "Constructors"
    Public Sub New(contextFactory As System.Func(Of Lorvator.DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub
#End Region
#Region "Methods"
    Public Function GetItem(id As Guid) As Customer Implements Models.Repositories.IGenericReadOnlyRepository(Of Customer, Guid).GetItem
        Using context = _contextFactory.Invoke
            ' Returns Nothing when no customer has that id.
            Return GetCustomers(context).FirstOrDefault(Function(x) x.CustomerUID = id)
        End Using
    End Function

    Public Function GetItems(query As IQuery(Of Customer)) As IEnumerable(Of Customer) Implements Models.Repositories.IGenericReadOnlyRepository(Of Customer, Guid).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
        Using context = _contextFactory.Invoke
            ' ToList runs the query while the context is still open; deferred enumeration would
            ' otherwise hit a disposed context.
            Return GetCustomers(context).Where(query.AsExpression).ToList()
        End Using
    End Function

    Private Function GetCustomers(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of Customer)
        ' Stays IQueryable so that callers' filters on Customer properties compose into the same
        ' query before it runs.
        Return context.KundenSet.Select(Function(x) New Customer With {.CustomerUID = x.KundeUID, .Name = x.Bezeichnung})
    End Function
#End Region
#Region "Fields"
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)
#End Region
End Class
End Namespace
