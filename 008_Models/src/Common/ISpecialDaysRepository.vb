' Returns one employment's special days for a date interval as an IList.
Namespace Common
    Public Interface ISpecialDaysRepository
        Function GetSpecialDays(employmentId As Guid, intervalStart As Date, intervalEnd As Date) As IList(Of SpecialDay)
    End Interface
End Namespace
