' Declares a lookup of employments for businesses and departments over an interval, plus the
' option enums for the adaption scope and for existing performances.
Namespace Worktimes.SalesToPerformances
    Public Interface IGetPerformanceAdoptionDataCommand
        ''' <summary>
        ''' Businesses and departments are passed as id sequences, and the interval is given by two
        ''' separate dates.
        ''' </summary>
        Function GetCalculationData(businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of Employment)
    End Interface

    Public Enum PerformanceAdaptionOptions
        SingleWorktime
        SingleEmployment
        AllEmployments
    End Enum

    Public Enum ExistingPerformanceOptions
        Keep
        Overwrite
    End Enum
End Namespace
