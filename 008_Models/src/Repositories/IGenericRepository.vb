' Declares generic repository contracts: a read-write one keyed by Guid, two read-only ones, a
' query that yields a filter expression, and a late-save extension. Every GetItems takes an IQuery
' whose AsExpression supplies the predicate as an expression tree.
Imports System.Linq.Expressions
Imports Models.Repositories

Namespace Repositories
    ''' <summary>
    ''' Provides generic CRUD operations
    ''' </summary>
    ''' <typeparam name="T">type of the item</typeparam>
    Public Interface IGenericRepository(Of T)
        Sub Add(item As T)

        Sub Delete(item As T)
        Sub MarkAsChanged(item As T)
        Sub ClearChanges()

        Sub SaveChanges()
        Function GetItem(id As Guid) As T
        Function GetItems(query As IQuery(Of T)) As IEnumerable(Of T)
    End Interface

    ''' <summary>
    ''' Without a key type, this read-only form offers filtered reads only and no GetItem.
    ''' </summary>
    Public Interface IGenericReadOnlyRepository(Of TValue)
        Function GetItems(query As IQuery(Of TValue)) As IEnumerable(Of TValue)
    End Interface

    Public Interface IGenericReadOnlyRepository(Of TValue, TKey)
        Function GetItem(id As TKey) As TValue
        Function GetItems(query As IQuery(Of TValue)) As IEnumerable(Of TValue)
    End Interface

    Public Interface IQuery(Of TType)
        Function AsExpression() As Expression(Of Func(Of TType, Boolean))

    End Interface

    ''' <summary>
    ''' Adds LateSaveChanges as a second save call, next to a settable HasLateSaver flag.
    ''' </summary>
    Public Interface ILateSavingRepository

        Sub LateSaveChanges()
        Property HasLateSaver As Boolean

    End Interface

End Namespace
