' Reads one shift by id, or the current shifts for given businesses and departments.
Namespace Plans
    Public Interface IShiftsRepository
        Function GetShift(id As Guid) As Shift

        Function GetCurrentShifts(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid)) As IList(Of Shift)
    End Interface
End Namespace
