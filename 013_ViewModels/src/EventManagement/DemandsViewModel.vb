Imports Models.Events
Imports Models.Plans
Imports Worktime = Models.Worktimes.Worktime
Imports ViewModels.EventManagement.Demands
Imports ViewModels.Services

Namespace EventManagement
    ''' <summary>
    ''' The demands of the selected event, one for each plan and worktime, and their summaries per
    ''' cost centre, day, half hour of the selected day, department quote and activity. An edit of
    ''' a demand's plan or worktime is passed on as PlanChanged or WorktimeChanged.
    ''' </summary>
    Public Class DemandsViewModel
        Inherits EventItemsViewModel(Of Demand)

        Private ReadOnly _getSelectedEvent As Func(Of [Event])
        Private _plans As IList(Of Plan) = New List(Of Plan)
        Private _worktimes As IList(Of Worktime) = New List(Of Worktime)

        Public Event SelectedDemandChanged(demand As Demand)
        Public Event SelectedDayChanged(day As Date)
        Public Event PlanChanged(demand As Demand)
        Public Event PlansCreated(demands As IEnumerable(Of Demand))
        Public Event PlanDeleted(demand As Demand)
        Public Event WorktimeChanged(demand As Demand)
        Public Event WorktimeCreated(demand As Demand)

        Public Sub New(repository As IEventsUnitOfWork, services As IServicesFactory, commands As IEventModuleCommandsFactory, getSelectedEvent As Func(Of [Event]), messageClient As IEventMessagesClient)
            MyBase.New(repository, services)
            _getSelectedEvent = getSelectedEvent
        End Sub

        Public Property Costcenters As IList(Of DemandCostcenterSummary) = New List(Of DemandCostcenterSummary)
        Public Property Days As IList(Of DemandDaySummary) = New List(Of DemandDaySummary)
        Public Property Hours As IList(Of DemandHourlySummary) = New List(Of DemandHourlySummary)
        Public Property Quotes As IList(Of ServiceQuoteSummary) = New List(Of ServiceQuoteSummary)
        Public Property DepartmentActivities As IList(Of DepartmentActivitySummary) = New List(Of DepartmentActivitySummary)
        Public Property PlanHours As Double
        Public Property WorktimeHours As Double

        Private _selectedDemand As Demand
        Public Property SelectedDemand As Demand
            Get
                Return _selectedDemand
            End Get
            Set(value As Demand)
                If Equals(_selectedDemand, value) Then Return
                _selectedDemand = value
                OnPropertyChanged()
                RaiseEvent SelectedDemandChanged(value)
            End Set
        End Property

        ''' <summary>
        ''' The day whose half hours the hourly summary shows.
        ''' </summary>
        Private _selectedDay As Date = Date.Today
        Public Property SelectedDay As Date
            Get
                Return _selectedDay
            End Get
            Set(value As Date)
                If _selectedDay = value Then Return
                _selectedDay = value
                OnPropertyChanged()
                CreateSummaries()
                RaiseEvent SelectedDayChanged(value)
            End Set
        End Property

        ''' <summary>
        ''' Reads the plans and worktimes of the event; the demands are made from them.
        ''' </summary>
        Protected Overrides Function GetEventItems(eventId As Guid) As IEnumerable(Of Demand)
            _plans = Repository.Plans.GetEventPlans(eventId)
            _worktimes = Repository.Worktimes.GetEventWorktimes(eventId)
            Return _plans.Select(Function(p) New Demand(p)).Concat(_worktimes.Select(Function(t) New Demand(t))).OrderBy(Function(d) d.Day).ToList()
        End Function

        ''' <summary>
        ''' The selected day goes back to the event's first day and the first demand is selected.
        ''' </summary>
        Protected Overrides Sub OnItemsChanged()
            If _getSelectedEvent?.Invoke() Is Nothing Then
                _plans = New List(Of Plan)
                _worktimes = New List(Of Worktime)
            End If
            For Each demand In Items
                AddHandler demand.PlanValueChanged, Sub(d) RaiseEvent PlanChanged(d)
                AddHandler demand.WorktimeValueChanged, Sub(d) RaiseEvent WorktimeChanged(d)
            Next
            Dim ev = _getSelectedEvent?.Invoke()
            If ev IsNot Nothing Then SelectedDay = ev.EventStart.Date
            SelectedDemand = Items.FirstOrDefault()
            CreateSummaries()
        End Sub

        Public Sub HandleCopiedFromTemplate(ev As [Event], templateInfo As Commands.TemplateSelectionResult)
            If templateInfo.CopyDemands Then HandleSelectedEventChanged(ev)
        End Sub

        ''' <summary>
        ''' Sums the plans and worktimes up again, e.g. after the number of guests changed.
        ''' </summary>
        Public Sub CreateSummaries()
            Dim summary As New SummaryCache()
            Dim planSummary As New PlanSummariesCache()
            For Each plan In _plans
                summary.AddPlan(plan, _selectedDay)
                planSummary.AddPlan(plan)
            Next
            For Each time In _worktimes
                ' The cost centre summary also adds the worktime's hours to WorktimeHours.
                summary.AddToCostcenterSummary(time)
                summary.AddToDaySummary(time)
                If time.Day = _selectedDay Then summary.AddToHourlySummary(time)
            Next
            Dim ev = _getSelectedEvent?.Invoke()
            summary.SetEventInformationInSummaries(ev)
            planSummary.SetEventInformationInSummaries(ev)
            Costcenters = summary.Costcenters
            Days = summary.Days
            Hours = summary.Hours
            Quotes = planSummary.Quotes
            DepartmentActivities = planSummary.DepartmentActivities
            PlanHours = summary.PlanHours
            WorktimeHours = summary.WorktimeHours
            For Each name In {NameOf(Costcenters), NameOf(Days), NameOf(Hours), NameOf(Quotes), NameOf(DepartmentActivities), NameOf(PlanHours), NameOf(WorktimeHours)}
                OnPropertyChanged(name)
            Next
        End Sub

    End Class
End Namespace
