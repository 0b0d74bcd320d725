' Repository for process sets fetched per customer id. It has Add and MarkAsChanged but no delete
' member, category and group lookups, and SaveChanges for writing.
Imports System.Collections.Generic
Imports Lorvator.DataModels.HumanResources
Imports Models.Common
Imports Models.CustomerManagement

Namespace CustomerManagement.DataAccess
    Public Interface IProcessSetsRepository

        Sub Add(processSet As VorgangsSets)

        Sub MarkAsChanged(processSet As VorgangsSets)

        Function GetCategories() As IEnumerable(Of Category)

        Function GetGroups() As IEnumerable(Of Group)

        Function GetSets(customerId As Guid) As IEnumerable(Of VorgangsSets)

        Sub SaveChanges()

    End Interface
End Namespace
