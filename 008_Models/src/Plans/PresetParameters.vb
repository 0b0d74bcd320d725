' Holds preset values for creating a day template, a single plan, or a range of plans.
Namespace Plans
    Public Class PlanDayTemplatePresets
        ''' <summary>
        ''' A nullable Guid lets a preset value stay unset, as distinct from a concrete id.
        ''' </summary>
        Public BusinessId As Guid?
        Public Day As Date
        Public EventId As Guid?
    End Class

    Public Class PlanPresets
        Public ActivityId As Guid?
        Public Break As Double
        Public BusinessId As Guid?
        Public DepartmentId As Guid?
        Public Day As Date
        Public EmploymentId As Guid?
        Public EventId As Guid?
        Public From As Date?
        Public Until As Date?
        Public WorkplaceId As Guid?
    End Class

    Public Class PlanRangePresets
        ''' <summary>
        ''' Unlike in PlanPresets, these four ids are not nullable, so a range preset always carries
        ''' a value for each.
        ''' </summary>
        Public ActivityId As Guid
        Public BusinessId As Guid
        Public DepartmentId As Guid
        Public EventId As Guid?
        Public WorkplaceId As Guid
        Public CurrentDay As Date?
        Public From As Date?
        Public Until As Date?
    End Class
End Namespace
