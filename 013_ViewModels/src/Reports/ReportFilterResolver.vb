' Maps a report identifier to the interface type that a filter resolver for that report must
' implement, or to Nothing when the report has none. One shared function does the whole job with a
' single Select Case and keeps no state, so calls need no set order and do not affect one another.
' Callers get a System.Type rather than an instance, so finding or building an object that
' implements the interface is left to whatever consumes the result. Several reports share one
' interface. Reports not listed end in the same Nothing as those mapped to Nothing explicitly, so
' callers must check for Nothing before using the type.
Namespace Reports
  ''' <summary>
  ''' Helper for defining various Filter Resolver Interface Types from Report Identifier
  ''' </summary>
  Public Class ReportFilterResolver

    ''' <summary>
    ''' Resource Resolver Type from Report Id. Report Id <see cref="HumanResourcesEnums.Reports"/>
    ''' </summary>
    ''' <param name="reportId">Id of Report (<see cref="HumanResourcesEnums.Reports"/>)</param>
    ''' <returns>Type of Resource Resolver Interface</returns>
    Public Shared Function GetReportResolverType(reportId As HumanResourcesEnums.Reports) As Type

      ' Each Case returns straight away, so the first matching value decides the result; for
      ' example, passing Showcases yields GetType(IListFilterResolver) and no later Case is
      ' reached.
      Select Case reportId

        ' Settlements is written without the ViewModels.Reports prefix that most other cases use,
        ' so it is resolved from the enclosing Reports namespace and the project's imports.
        Case HumanResourcesEnums.Reports.BatchBasedSettlement

          Return GetType(Settlements.IBatchBasedSettlementReportFilterResolver)

        ' Showcases and CustomList both return IListFilterResolver, so the returned type alone
        ' cannot tell those two reports apart.
        Case HumanResourcesEnums.Reports.Showcases
          Return GetType(IListFilterResolver)

        ' Nothing here looks the same to a caller as the Case Else result, so a known report
        ' without a filter interface cannot be told apart from an unlisted identifier.
        Case HumanResourcesEnums.Reports.WeekplanEmployeegroups
          Return Nothing
        ' The employee and workplace weekplan variants share one interface, while the plain
        ' employee-groups weekplan above has none.
        Case HumanResourcesEnums.Reports.WeekplanEmployeegroupsEmp
          Return GetType(ViewModels.Reports.WorkplaceWeekplan.IWorkplaceWeekplanFilterResolver)
        Case HumanResourcesEnums.Reports.WeekplanWorkplacegroups
          Return GetType(ViewModels.Reports.WorkplaceWeekplan.IWorkplaceWeekplanFilterResolver)
        ' Neither approval report has a filter resolver interface.
        Case HumanResourcesEnums.Reports.EmployeeGroupApprovals
          Return Nothing
        Case HumanResourcesEnums.Reports.WorkplaceGroupApprovals
          Return Nothing
        ' Businessbook and BusinessbookEmp share the same interface, so one implementation has to
        ' serve both reports.
        Case HumanResourcesEnums.Reports.Businessbook
          Return GetType(ViewModels.Reports.Businessbook.IBusinessBookReportFilterResolver)
        Case HumanResourcesEnums.Reports.BusinessbookEmp
          Return GetType(ViewModels.Reports.Businessbook.IBusinessBookReportFilterResolver)
        ' The multiple-day and month dayplan reports both use IDayplanFilterResolver.
        Case HumanResourcesEnums.Reports.DayplanMultipleDay
          Return GetType(ViewModels.Reports.Dayplan.IDayplanFilterResolver)
        Case HumanResourcesEnums.Reports.MailingLogs
          Return Nothing
        Case HumanResourcesEnums.Reports.AbsenceSum
          Return GetType(ViewModels.Reports.Absences.IAbsenceSumsFilterResolver)
        Case HumanResourcesEnums.Reports.BirthdayList
          Return GetType(ViewModels.Reports.Employees.IBirthdayListFilterResolver)
        ' The per-employment absence list and its crosstable form share
        ' IYearAbsencesFilterResolver.
        Case HumanResourcesEnums.Reports.AbsencesEmployment
          Return GetType(ViewModels.Reports.Absences.IYearAbsencesFilterResolver)
        Case HumanResourcesEnums.Reports.AbsencesEmploymentCrosstable
          Return GetType(ViewModels.Reports.Absences.IYearAbsencesFilterResolver)
        Case HumanResourcesEnums.Reports.LoginCodeList
          Return GetType(ViewModels.Reports.Employees.ILoginCodeFilterResolver)
        Case HumanResourcesEnums.Reports.SpecialReportingTasks
          Return Nothing
        ' EmployeeMessages and EmployeeMessagesAll further down return the same interface.
        Case HumanResourcesEnums.Reports.EmployeeMessages
          Return GetType(ViewModels.Reports.Employees.IEmployeeMessagesFilterResolver)
        Case HumanResourcesEnums.Reports.WeekplanEmployeeMain
          Return GetType(ViewModels.Reports.EmployeeWeekplan.IEmployeeWeekplanFilterResolver)
        Case HumanResourcesEnums.Reports.WeekplanEmployeeIsTimes
          Return GetType(ViewModels.Reports.EmployeeWeekplan.IEmployeeWeekplanFilterResolver)
        Case HumanResourcesEnums.Reports.WishbookEmployee
          Return GetType(ViewModels.Reports.Employees.IEmployeeWishbookFilterResolver)
        ' The month and day overviews share one interface, while EmployeetimesSum gets its own
        ' sums interface.
        Case HumanResourcesEnums.Reports.EmployeetimesMonthOverview
          Return GetType(ViewModels.Reports.Employeetimes.IEmployeetimesFilterResolver)
        Case HumanResourcesEnums.Reports.EmployeetimesDayOverview
          Return GetType(ViewModels.Reports.Employeetimes.IEmployeetimesFilterResolver)
        Case HumanResourcesEnums.Reports.EmployeetimesSum
          Return GetType(ViewModels.Reports.Employeetimes.IEmployeetimeSumsFilterResolver)
        ' This and EmployeetimesMonthOverviewEmp return IReportInfoResolver, an interface not
        ' named as a filter resolver, unlike most of the other cases.
        Case HumanResourcesEnums.Reports.DetailsDayBusinessbook
          Return GetType(IReportInfoResolver)
        Case HumanResourcesEnums.Reports.AbsencesMonth
          Return GetType(ViewModels.Reports.Absences.IEmployeeAbsencesFilterResolver)
        Case HumanResourcesEnums.Reports.GroupList
          Return GetType(ViewModels.Reports.Employees.IEmployeeBaseDataFilterResolver)
        Case HumanResourcesEnums.Reports.Timesjournal
          Return GetType(ViewModels.Reports.Timesjournal.ITimesjournalFilterResolver)
        Case HumanResourcesEnums.Reports.RequiredDocuments
          Return GetType(ViewModels.Reports.Employees.IRequiredDocumentsFilterResolver)
        Case HumanResourcesEnums.Reports.EmployeeMessagesAll
          Return GetType(ViewModels.Reports.Employees.IEmployeeMessagesFilterResolver)

        ' NoReport is mapped to Nothing explicitly, which gives the same result Case Else would.
        Case HumanResourcesEnums.Reports.NoReport
          Return Nothing

        ' The week and week-days plan-time reports use two different interfaces, even though both
        ' sit in the PlantimesEmployment namespace.
        Case HumanResourcesEnums.Reports.PlantimesEmploymentWeek
          Return GetType(ViewModels.Reports.PlantimesEmployment.IPlantimesEmploymentFilterResolver)
        Case HumanResourcesEnums.Reports.PlantimesEmploymentWeekDays
          Return GetType(ViewModels.Reports.PlantimesEmployment.IPlantimesEmploymentWeekFilterResolver)
        Case HumanResourcesEnums.Reports.SimpleStampList
          Return GetType(ViewModels.Reports.Stamptimes.IStamptimesFilterResolver)
        ' DayTimesDetails and DayTimesMonth share IDayTimesFilterResolver, while DayTimesSum uses
        ' the separate sums interface.
        Case HumanResourcesEnums.Reports.DayTimesDetails
          Return GetType(ViewModels.Reports.DayTimes.IDayTimesFilterResolver)
        Case HumanResourcesEnums.Reports.DayTimesSum
          Return GetType(ViewModels.Reports.DayTimes.IDayTimesSumsFilterResolver)
        Case HumanResourcesEnums.Reports.DayTimesMonth
          Return GetType(ViewModels.Reports.DayTimes.IDayTimesFilterResolver)
        Case HumanResourcesEnums.Reports.DayplanMonth
          Return GetType(ViewModels.Reports.Dayplan.IDayplanFilterResolver)
        ' Both phone list variants, with and without workplace grouping, use
        ' IPhonelistFilterResolver.
        Case HumanResourcesEnums.Reports.PhoneList
          Return GetType(ViewModels.Reports.Employees.IPhonelistFilterResolver)
        Case HumanResourcesEnums.Reports.PhoneListWorkplaceGroup
          Return GetType(ViewModels.Reports.Employees.IPhonelistFilterResolver)
        Case HumanResourcesEnums.Reports.CustomList

          Return GetType(IListFilterResolver)

        Case HumanResourcesEnums.Reports.EmployeetimesMonthOverviewEmp
          Return GetType(IReportInfoResolver)
        ' The time account month report and its sum version get separate interfaces.
        Case HumanResourcesEnums.Reports.TimeAccountMonth
          Return GetType(ViewModels.Reports.TimeAccount.ITimeAccountEmploymentFilterResolver)
        Case HumanResourcesEnums.Reports.TimeAccountMonthSum
          Return GetType(ViewModels.Reports.TimeAccount.ITimeAccountEmploymentSumFilterResolver)
        Case HumanResourcesEnums.Reports.ReservationList
          Return GetType(ViewModels.Reports.Reservations.IReservationsFilterResolver)
        ' Each event report maps to its own interface; EventTasks and EventEmployeeTasks differ,
        ' one using a task-list interface and the other a single-task interface.
        Case HumanResourcesEnums.Reports.EventInfoMainlist
          Return GetType(ViewModels.Reports.Events.IEventDetailsFilterResolver)
        Case HumanResourcesEnums.Reports.EventAgenda
          Return GetType(ViewModels.Reports.Events.IEventsAgendaFilterResolver)
        Case HumanResourcesEnums.Reports.EventFunctions
          Return GetType(ViewModels.Reports.Events.IEventFunctionsFilterResolver)
        Case HumanResourcesEnums.Reports.EventTasks
          Return GetType(ViewModels.Reports.Events.IEventTaskListFilterResolver)
        Case HumanResourcesEnums.Reports.EventEmployeeTasks
          Return GetType(ViewModels.Reports.Events.IEventTaskFilterResolver)
        ' The Solrotro reports use the names as they stand; Projectinfo, Protokoll and
        ' ThemenBlatter each map to a different meeting interface.
        Case HumanResourcesEnums.Reports.EnterProjHourlyBase
          Return GetType(ViewModels.Reports.Solrotro.IEnterProjectTimesFilterResolver)
        Case HumanResourcesEnums.Reports.Projectinfo
          Return GetType(ViewModels.Reports.Solrotro.IMeetingFilterResolver)
        Case HumanResourcesEnums.Reports.Protokoll

          Return GetType(ViewModels.Reports.Solrotro.IMeetingProtocollFilterResolver)
        Case HumanResourcesEnums.Reports.ThemenBlatter

          Return GetType(ViewModels.Reports.Solrotro.IMeetingThemeCardsFilterResolver)

        Case HumanResourcesEnums.Reports.EventLocations
          Return GetType(ViewModels.Reports.Events.IEventLocationsFilterResolver)
        Case HumanResourcesEnums.Reports.WorktimesList
          Return GetType(ViewModels.Reports.Worktimes.IWorktimesListFilterResolver)
        Case HumanResourcesEnums.Reports.EnterWorktimesList
          Return GetType(ViewModels.Reports.Worktimes.IEnterWorktimesListFilterResolver)
        Case HumanResourcesEnums.Reports.Notes
          Return GetType(ViewModels.Reports.Common.INotesFilterResolver)
        ' The ActiveDirectory report is served by the web access info interface.
        Case HumanResourcesEnums.Reports.ActiveDirectory
          Return GetType(ViewModels.Reports.WebAccessInfo.IEmploymentWebAccessInfoFilterResolver)
        Case HumanResourcesEnums.Reports.EmploymentList
          Return GetType(ViewModels.Reports.Employees.IEmploymentsListFilterResolver)

        ' TaskDetailstList gets a simple-list interface, while SpecialTasks gets the task-detail
        ' interface.
        Case HumanResourcesEnums.Reports.TaskDetailstList
          Return GetType(ViewModels.Reports.Tasks.ISimpleListFilterResolver)
        Case HumanResourcesEnums.Reports.SpecialTasks
          Return GetType(ViewModels.Reports.Tasks.ITaskDetailFilterResolver)
        ' IDocumentsFilterResolver and ITreeListFilterResolver are written without a namespace
        ' prefix, so they resolve like IListFilterResolver above.
        Case HumanResourcesEnums.Reports.Documents
          Return GetType(IDocumentsFilterResolver)
        Case HumanResourcesEnums.Reports.WorktimesApproveList
          Return GetType(ViewModels.Reports.Worktimes.IApproveWorktimeFilterResolver)
        Case HumanResourcesEnums.Reports.FirmTreeList
          Return GetType(ITreeListFilterResolver)


        ' Any value not listed above returns Nothing rather than throwing, including enum members
        ' added later and integers cast to the enum that match no named member.
        Case Else
          Return Nothing

      End Select

    End Function

  End Class
End Namespace
