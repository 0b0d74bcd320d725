' Symbols can be read all at once as an IList or singly by id.
Imports System.Collections.Generic

Namespace Common
    Public Interface ISymbolsRepository
        Sub Add(symbol As Symbol)
        Sub Delete(symbol As Symbol)
        Sub MarkAsChanged(symbol As Symbol)
        Function GetAll() As IList(Of Symbol)
        Function GetSymbol(id As Guid) As Symbol
        Sub ClearChanges()
        Sub SaveChanges()
    End Interface
End Namespace
