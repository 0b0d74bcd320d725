' Reads day info types for businesses and departments, whose ids then select the day infos inside
' a date interval.
Namespace Plans.DayInfos
    Public Interface IDayInfoRepository
        Function GetInfotypes(businessIds As IEnumerable(Of Guid), departmentIds As IEnumerable(Of Guid)) As IList(Of DayInfoType)
        Function GetDayInfos(typeIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of DayInfo)

        Sub ClearChanges()
        Sub SaveChanges()
    End Interface
End Namespace
