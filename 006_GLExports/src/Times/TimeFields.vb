' Fields a times export can draw on, from stamps to workplace names.
Namespace Times
    Public Enum TimeFields
        ''' <summary>
        ''' Members take values zero upward in declaration order, so inserting one shifts later
        ''' values.
        ''' </summary>
        ActivityId
        ActivityName
        [Break]
        BusinessId
        BusinessName
        Day
        CostCenterId
        CostCenterName
        DepartmentId
        DepartmentName
        EmployeeFirstName
        EmployeeId
        EmployeeLastName
        EmployeeNickname
        HoursBrutto
        HoursNetto
        StampIn
        StampOut
        WorkplaceId
        WorkplaceName
        DayFromWorkStart
        DayFromWorkEnd
        EmployeeIdDatev
        EmployeeIdOthers
    End Enum
End Namespace
