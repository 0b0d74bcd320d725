' The filter resolver types that ReportFilterResolver names for its reports. Where 002's report data
' providers read a resolver as an option interface, its type inherits that one; what options the
' other reports offer is recorded nowhere, so ReportParameter.GetParameters offers none for them.
' The program's reporting layer hands in the resolvers.
Namespace Reports
    ''' <summary>
    ''' Declares the resolver types as marker interfaces. Their option sets come only from what they
    ''' inherit, because ReportParameter.GetParameters reads GetInterfaces. For an interface type,
    ''' GetInterfaces returns its base interfaces, not the type itself. Example:
    ''' IDocumentsFilterResolver gives one base, ISelectItemsResolver, which the map turns into
    ''' SelectedItems. An empty interface gives an empty sequence. Adding an Inherits of a mapped
    ''' option interface to any of these types makes GetParameters offer that option with no other
    ''' registration.
    ''' </summary>
    Public Interface IDocumentsFilterResolver
        Inherits ISelectItemsResolver
    End Interface
    Public Interface IListFilterResolver
    End Interface
    ''' <summary>
    ''' Inherits ISelectItemsResolver, so it also yields SelectedItems.
    ''' </summary>
    Public Interface ITreeListFilterResolver
        Inherits ISelectItemsResolver
    End Interface
    Namespace Absences
        ''' <summary>
        ''' This one and every other empty resolver below yield no option from GetParameters.
        ''' </summary>
        Public Interface IAbsenceSumsFilterResolver
        End Interface
        Public Interface IEmployeeAbsencesFilterResolver
        End Interface
        Public Interface IYearAbsencesFilterResolver
        End Interface
    End Namespace
    Namespace Businessbook
        Public Interface IBusinessBookReportFilterResolver
        End Interface
    End Namespace
    Namespace Common
        Public Interface INotesFilterResolver
        End Interface
    End Namespace
    Namespace DayTimes
        Public Interface IDayTimesFilterResolver
        End Interface
        Public Interface IDayTimesSumsFilterResolver
        End Interface
    End Namespace
    Namespace Dayplan
        Public Interface IDayplanFilterResolver
        End Interface
    End Namespace
    Namespace EmployeeWeekplan
        Public Interface IEmployeeWeekplanFilterResolver
        End Interface
    End Namespace
    Namespace Employees
        Public Interface IBirthdayListFilterResolver
        End Interface
        Public Interface IEmployeeBaseDataFilterResolver
        End Interface
        Public Interface IEmployeeMessagesFilterResolver
        End Interface
        Public Interface IEmployeeWishbookFilterResolver
        End Interface
        Public Interface IEmploymentsListFilterResolver
        End Interface
        Public Interface ILoginCodeFilterResolver
        End Interface
        Public Interface IPhonelistFilterResolver
        End Interface
        Public Interface IRequiredDocumentsFilterResolver
        End Interface
    End Namespace
    Namespace Employeetimes
        Public Interface IEmployeetimeSumsFilterResolver
        End Interface
        Public Interface IEmployeetimesFilterResolver
        End Interface
    End Namespace
    Namespace Events
        Public Interface IEventDetailsFilterResolver
        End Interface
        Public Interface IEventFunctionsFilterResolver
        End Interface
        Public Interface IEventLocationsFilterResolver
        End Interface
        Public Interface IEventTaskFilterResolver
        End Interface
        Public Interface IEventTaskListFilterResolver
        End Interface
        Public Interface IEventsAgendaFilterResolver
        End Interface
    End Namespace
    Namespace PlantimesEmployment
        Public Interface IPlantimesEmploymentFilterResolver
        End Interface
        Public Interface IPlantimesEmploymentWeekFilterResolver
        End Interface
    End Namespace
    Namespace Reservations
        Public Interface IReservationsFilterResolver
        End Interface
    End Namespace
    Namespace Solrotro
        Public Interface IEnterProjectTimesFilterResolver
        End Interface
        Public Interface IMeetingFilterResolver
        End Interface
        Public Interface IMeetingProtocollFilterResolver
        End Interface
        Public Interface IMeetingThemeCardsFilterResolver
        End Interface
    End Namespace
    Namespace Stamptimes
        Public Interface IStamptimesFilterResolver
        End Interface
    End Namespace
    Namespace Tasks
        Public Interface ISimpleListFilterResolver
        End Interface
        ''' <summary>
        ''' ISelectedTaskResolver has no entry in the option map, so this type still yields an empty
        ''' sequence. Its base only lets the resolver carry TaskId, which
        ''' ProductionReportFilterResolver implements through IReportFilterResolver.
        ''' </summary>
        Public Interface ITaskDetailFilterResolver
            Inherits ISelectedTaskResolver
        End Interface
    End Namespace
    Namespace TimeAccount
        Public Interface ITimeAccountEmploymentFilterResolver
        End Interface
        Public Interface ITimeAccountEmploymentSumFilterResolver
        End Interface
    End Namespace
    Namespace Timesjournal
        Public Interface ITimesjournalFilterResolver
        End Interface
    End Namespace
    Namespace WebAccessInfo
        Public Interface IEmploymentWebAccessInfoFilterResolver
        End Interface
    End Namespace
    Namespace WorkplaceWeekplan
        Public Interface IWorkplaceWeekplanFilterResolver
        End Interface
    End Namespace
    Namespace Worktimes
        ''' <summary>
        ''' ISelectedWorktimeResolver is not in the option map either, so no option is offered here.
        ''' Only WorktimeId is carried.
        ''' </summary>
        Public Interface IApproveWorktimeFilterResolver
            Inherits ISelectedWorktimeResolver
        End Interface
        Public Interface IEnterWorktimesListFilterResolver
        End Interface
        Public Interface IWorktimesListFilterResolver
        End Interface
    End Namespace
End Namespace

Namespace Settlements
    ''' <summary>
    ''' Sits in the Settlements namespace rather than Reports, so references to it need that
    ''' namespace. It offers no option.
    ''' </summary>
    Public Interface IBatchBasedSettlementReportFilterResolver
    End Interface
End Namespace
