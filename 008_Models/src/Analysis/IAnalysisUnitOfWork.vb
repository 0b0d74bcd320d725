' Declares two analysis lookups. The first returns thresholds for business ids, and the second
' returns year numbers as integers for given business and department ids.
Namespace Analysis
    Public Interface IThresholdsRepository
        Function GetThresholds(ByVal businesses As IEnumerable(Of Guid)) As IList(Of Threshold)
    End Interface


    Public Interface IYearsWithMovingDataRepository
        Function GetYearsWithData(ByVal businesses As IEnumerable(Of Guid),
                                  ByVal departments As IEnumerable(Of Guid)) As IList(Of Integer)
    End Interface
End Namespace
