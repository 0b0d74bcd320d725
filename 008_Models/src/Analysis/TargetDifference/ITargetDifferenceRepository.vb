' Fetches target-difference rows for a date interval, limited to the given business ids, as a
' list.
Namespace Analysis.TargetDifference
    Public Interface ITargetDifferenceRepository
        Function GetData(ByVal intervalStart As Date,
                         ByVal intervalEnd As Date,
                         ByVal businesses As IEnumerable(Of Guid)) As IList(Of TargetDifferenceData)
    End Interface
End Namespace
