Namespace Reports
''' <summary>
''' Every report setting in one: what a report is printed with. The options a report offers come
''' from the interfaces its own resolver type names (see ReportParameter.GetParameters).
''' </summary>
Public Interface IReportFilterResolver
    Inherits ITimeRangeResolver, IBusinessAndDepartmentResolver, IStampStatesResolver, IReportInfoResolver,
        IEmploymentFilterResolver, IShowDeletedResolver, ISelectedBusinessResolver, IPlanStatesResolver,
        Dayplan.IShowEventSettings, IShowPlanShortsResolver, IShowBreakResolver, DayTimes.IShowStamptimesSettingsResolver,
        ISelectedEmploymentResolver, Employeetimes.IDateFilterResolver, EmployeeWeekplan.IEmployeeWeekplanFilterOptionsResolver,
        IShowUntilResolver, EmployeeWeekplan.IEmployeeWeekplanPlanReportTemplateResolver, IGroupingResolver,
        Reservations.ISelectReservationResolver, IDateAssignmentResolver, IShowDayInfosResolver, ISelectedEventResolver,
        IShowNoteTextResolver, ISubreportResolver, ISelectedMeetingResolver, Common.INotesLinkResolver,
        Tasks.ISimpleListLinkResolver, ISelectedTaskResolver, ISelectItemsResolver, ISelectedWorktimeResolver,
        IGroupByShiftsResolver, Employees.IFilterEmploymentPeriod, IPageBreakeAfterBusinessHeaderGroupResolver,
        IShowHoursResolver, ISortResolver, IShowPlanStateResolver
End Interface
End Namespace
