' Declares plan storage and two units of work that bundle it with related repositories.
' IPlansRepository inherits the local queries of IPlansLocalStorage and adds staging plus lookups
' by id, by event and by employment over an interval. ISetPlanStatesUnitOfWork pairs plans with
' events and quick messages, while IPlansUnitOfWork pairs them with assignment data, planning,
' templates, free plans and day infos.
Imports Models.Repositories

Namespace Plans
    Public Interface IPlansRepository
        Inherits IPlansLocalStorage

        Sub Add(plan As Plan)
        Sub Delete(plan As Plan)
        Sub MarkAsChanged(plan As Plan)
        Sub ClearChanges()

        Function GetPlan(id As Guid) As Plan
        Function GetPlans(ids As IEnumerable(Of Guid)) As IList(Of Plan)
        Function GetEventPlans(eventId As Guid) As IList(Of Plan)
        Function GetEventPlans(eventId As Guid, intervalStart As Date _
                               , intervalEnd As Date _
                               , Optional except As IEnumerable(Of Guid) = Nothing) As IList(Of Plan)
        ''' <summary>
        ''' Takes several events but a single day, and here the exclusion list is required rather
        ''' than optional.
        ''' </summary>
        Function GetEventPlans(eventIds As IEnumerable(Of Guid), day As Date, except As IEnumerable(Of Guid)) As IList(Of Plan)
        Function GetPlans(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, Optional exclude As IEnumerable(Of Guid) = Nothing) As IList(Of Plan)

        Sub SetPlanLinkInformation(plan As Plan)

    End Interface

    Public Interface ISetPlanStatesUnitOfWork
        Inherits IRepository

        ReadOnly Property Events As Events.IEventsRepository
        ReadOnly Property Plans As IPlansRepository
        ReadOnly Property QuickMessages As Messages.IQuickMessagesRepository

    End Interface

    Public Interface IPlansUnitOfWork
        Inherits IRepository
        ReadOnly Property Activities As Assignment.IActivitiesRepository
        ReadOnly Property Businesses As Assignment.IBusinessesRepository
        ReadOnly Property Departments As Assignment.IDepartmentsRepository
        ReadOnly Property Plans As IPlansRepository
        ''' <summary>
        ''' Typed as Plans.Planning.IPlanningRepository, the employment and plan-entry query, not
        ''' the grouping query of the Planning namespace.
        ''' </summary>
        ReadOnly Property Planning As Plans.Planning.IPlanningRepository
        ReadOnly Property Templates As ITemplatesRepository
        ReadOnly Property Workplaces As Assignment.IWorkplacesRepository
        ReadOnly Property FreePlans As IFreePlansRepository
        ReadOnly Property DayInfos As DayInfos.IDayInfoRepository
    End Interface

End Namespace
