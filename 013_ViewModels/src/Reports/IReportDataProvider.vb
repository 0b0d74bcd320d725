' Generic report data source: In makes the filter type contravariant and Out makes the result type
' covariant, so implementations can be assigned to broader result types or narrower filter types.
Namespace Reports
Public Interface IReportDataProvider(Of In TFilterResolver, Out TResult)

    Function GetData(ByVal filter As TFilterResolver) As IEnumerable(Of TResult)

End Interface
End Namespace
