' Repository for locations. Besides add, delete and mark, it offers an unfiltered list, a lookup
' by id, and a filtered query by branch ids, department ids and LocationSearchFields.
Namespace LocationManagement

    Public Interface ILocationsRepository

        Sub Add(location As Location)
        Sub Delete(location As Location)
        Sub MarkAsChanged(location As Location)

        Function GetAllLocations() As IEnumerable(Of Location)
        Function GetLocations(branches As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), searchOptions As LocationSearchFields) As IEnumerable(Of Location)
        Function GetLocation(ByVal id As Guid) As Location

        Sub ClearChanges()
        Sub SaveChanges()

    End Interface

End Namespace
