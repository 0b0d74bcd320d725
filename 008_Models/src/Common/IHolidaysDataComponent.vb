' Read-only holiday lookups over a date interval. They cover a set of businesses returned as a
' list, the same inputs returned as a HolidaysResult, or a single employment.
Imports Models.Common
Imports Models.Holidays

Namespace Common

    Public Interface IHolidaysDataComponent
        ReadOnly Property Holidays As IHolidaysRepository
    End Interface

    Public Interface IHolidaysRepository
        Function GetHolidays(businesses As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of Holiday)
        Function GetHolidaysByBusiness(businesses As IEnumerable(Of Guid), startDate As Date, endDate As Date) As HolidaysResult
        Function GetEmploymentHolidays(employmentUID As Guid, intervalStart As Date, intervalEnd As Date) As IEnumerable(Of Holiday)

    End Interface

End Namespace
