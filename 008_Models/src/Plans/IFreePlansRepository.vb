' Reads the free plans that fall inside a date interval.
Namespace Plans
    Public Interface IFreePlansRepository
        Function GetFreePlans(intervalStart As Date, intervalEnd As Date) As IEnumerable(Of Plan)
    End Interface
End Namespace
