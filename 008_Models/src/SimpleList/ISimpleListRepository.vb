' Contract for simple lists that queues edits and saves them itself. Reading goes only through a
' generic IQuery over SimpleList.
Namespace SimpleList

    Public Interface ISimpleListRepository

        Sub Add(ByVal list As SimpleList)
        Sub Delete(ByVal list As SimpleList)
        Sub MarkAsChanged(ByVal list As SimpleList)

        Sub ClearChanges()
        Sub SaveChanges()

        Function GetSimpleLists(ByVal query As Repositories.IQuery(Of SimpleList)) As IEnumerable(Of SimpleList)

    End Interface

End Namespace
