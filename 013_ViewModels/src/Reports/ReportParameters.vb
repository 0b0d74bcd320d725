' Names the kinds of parameter a report can take, from filters to display switches, grouping and
' subreports.
Namespace Reports
Public Enum ReportParameters

    ''' <summary>
    ''' Members take implicit values from 0 upward, so inserting or reordering one renumbers all
    ''' later members.
    ''' </summary>
    BusinessAndDepartmentFilter
    DateFilter
    EmployeeWeekplanFilterOption
    EmploymentFilter
    PlanStates
    Infos
    SingleBusiness
    SingleEmployment
    ShowBreak
    ShowDeleted
    ShowUntil
    EventSettings
    PlanShorts
    StamptimeSettings
    StampStates
    TimeRange
    CorrectionRows
    EmployeeWeekplanTemplate
    Grouping
    DateAssignment
    ShowDayInfos
    ShowNoteText
    Subreports
    NoteListTyp
    SelectedItems
    GroupByShifts
    FilterEmploymentPeriod
    PageBreaAfterBusinessHeaderGroup
    ShowHours
    ShowPlanState

End Enum
End Namespace
