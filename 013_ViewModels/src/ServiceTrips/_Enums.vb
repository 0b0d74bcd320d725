' Holds two enums: where an address is selected from, and which time quantity is derived from
' which.
Namespace ServiceTrips

    Public Enum SelectAddressTyp
        Employment
        Customer
        Link
    End Enum

    ''' <summary>
    ''' Each member name states its inputs and its result; for example, start plus duration gives
    ''' end.
    ''' </summary>
    Public Enum CalculationTyp
        StartPlusDurationResultsEnd
        EndMinusDurationResultsStart
        PlandurationMinusCalculateddurationResultsRisk
        PlandurationMinusCalculateddurationResultsBreak
        PlandurationMinusCalculateddurationResultsRiskAndBreak
    End Enum

End Namespace
