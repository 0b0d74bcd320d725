' Tree lists are edited like their items. They are read by owning employment, by a link type plus
' linked id, or as an employment's MyDay lists.
Imports HumanResourcesEnums

Namespace TreeLists
Public Interface ITreeListRepository

    Sub Add(ByVal list As TreeList)

    Sub Delete(ByVal list As TreeList)

    Sub MarkAsChanged(ByVal list As TreeList)

    Sub ClearChanges()

    Sub SaveChanges()

    Function GetEmploymentLists(ByVal employmentId As Guid) As IEnumerable(Of TreeList)

    Function GetLists(ByVal linkTyp As TreeListLinkTyp, ByVal linkId As Guid) As IEnumerable(Of TreeList)

    Function GetMyDayLists(ByVal employmentId As Guid) As IEnumerable(Of TreeList)


End Interface
End Namespace
