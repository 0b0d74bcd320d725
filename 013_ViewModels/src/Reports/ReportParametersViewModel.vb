Imports HumanResourcesEnums
Imports Models.Reports

Namespace Reports
    ''' <summary>
    ''' The settings a report is printed with: the user's business filter, a preset, the report's
    ''' groups, sort collections and subreports, handed on as one IReportFilterResolver.
    ''' </summary>
    Public Class ReportParametersViewModel
        Inherits ViewModelBase

        Private ReadOnly _repository As IReportsUnitOfWork
        Private ReadOnly _services As Services.IServicesFactory
        Private ReadOnly _commands As IReportsCommandFactory

        Private _startDate As Date = Date.Today
        Private _endDate As Date = Date.Today
        Private _companies As IEnumerable(Of Guid) = New Guid() {}
        Private _businesses As IEnumerable(Of Guid) = New Guid() {}
        Private _departments As IEnumerable(Of Guid) = New Guid() {}
        Private _planStates As IEnumerable(Of PlanStatus) = New PlanStatus() {}
        Private _stampStates As IEnumerable(Of ZeitenStatusEinsatz) = New ZeitenStatusEinsatz() {}
        Private _employeeCategories As IEnumerable(Of MitarbeiterKategorie) = New MitarbeiterKategorie() {}
        Private _employmentStates As IEnumerable(Of Beschäftigungsstatus) = New Beschäftigungsstatus() {}
        Private _preset As New ReportFilterPreset()
        Private _groups As New List(Of ReportGroup)
        Private _sortCollections As New List(Of ReportSortFieldCollection)
        Private _subreports As IEnumerable(Of Subreport) = New Subreport() {}
        Private _selectedItems As IEnumerable(Of Object) = New Object() {}

        Public Event ParametersChanged(sender As Object)

        Public Sub New(repository As IReportsUnitOfWork, Optional services As Services.IServicesFactory = Nothing, Optional commands As IReportsCommandFactory = Nothing)
            _repository = repository
            _services = services
            _commands = commands
        End Sub

        ''' <summary>
        ''' Takes the companies, businesses and departments of the program's filter; without one,
        ''' every business and department.
        ''' </summary>
        Public Async Function InitialzeAsync() As Task
            Dim filter = _services?.GetFilterResolver()
            If filter IsNot Nothing Then
                _companies = filter.GetCompanies()
                _businesses = filter.GetBusinesses()
                _departments = filter.GetDepartments()
            ElseIf _repository IsNot Nothing Then
                _businesses = Await Task.Run(Function() _repository.Businesses.GetAllBusinesses().Select(Function(x) x.BusinessUID).ToList())
                _departments = Await Task.Run(Function() _repository.Departments.GetAllDepartments().Select(Function(x) x.DepartmentUID).ToList())
            End If
        End Function

        ''' <summary>
        ''' Each of the four group slots takes the first group the report offers for it.
        ''' </summary>
        Public Sub SetGroups(groups As IEnumerable(Of ReportGroup))
            _groups = If(groups, New ReportGroup() {}).ToList()
        End Sub

        Private Function GetGroup(slot As GroupAvailability) As ReportGroup
            Return _groups.FirstOrDefault(Function(x) x.IsAvailable(slot))
        End Function

        ''' <summary>
        ''' The report is sorted by the first collection it offers.
        ''' </summary>
        Public Sub SetSortCollections(collections As IEnumerable(Of ReportSortFieldCollection))
            _sortCollections = If(collections, New ReportSortFieldCollection() {}).ToList()
        End Sub

        ''' <summary>
        ''' Every subreport the report offers is printed.
        ''' </summary>
        Public Sub SetSubreports(subreports As IEnumerable(Of Subreport))
            _subreports = If(subreports, New Subreport() {}).ToList()
        End Sub

        ''' <summary>
        ''' A newly chosen report starts with no items selected.
        ''' </summary>
        Public Sub SetSelectionItems(reportId As HumanResourcesEnums.Reports)
            _selectedItems = New Object() {}
        End Sub

        ''' <summary>
        ''' A newly chosen report starts without an employment state filter, unless a preset names one.
        ''' </summary>
        Public Sub SetEmploymentStates(reportId As HumanResourcesEnums.Reports)
            _employmentStates = If(_preset.EmploymentStates, New Beschäftigungsstatus() {})
        End Sub

        ''' <summary>
        ''' Takes every value the preset names; what it leaves Nothing keeps its current value.
        ''' </summary>
        Public Sub SetPreset(preset As ReportFilterPreset)
            If preset Is Nothing Then Return
            _preset = preset
            _startDate = If(preset.StartDate, _startDate)
            _endDate = If(preset.EndDate, _endDate)
            _businesses = If(preset.BusinessIds, _businesses)
            _departments = If(preset.DepartmentIds, _departments)
            _planStates = If(preset.PlanStates, _planStates)
            _stampStates = If(preset.StampStates, _stampStates)
            _employeeCategories = If(preset.EmployeeCategories, _employeeCategories)
            _employmentStates = If(preset.EmploymentStates, _employmentStates)
            RaiseEvent ParametersChanged(Me)
        End Sub

        ''' <summary>
        ''' Puts the user's own options for the report in, through the parameters command.
        ''' </summary>
        Public Async Function SetUserParameters(reportId As HumanResourcesEnums.Reports) As Task
            Dim command = _commands?.GetReportParametersCommand()
            If command Is Nothing Then Return
            Await Task.Run(Sub() command.TrySetDefaultParameters(reportId, Me, True))
            RaiseEvent ParametersChanged(Me)
        End Function

        ''' <summary>
        ''' The current settings as the resolver a report is printed with.
        ''' </summary>
        Public Function GetParameters() As IReportFilterResolver
            Dim employmentId = _preset.EmploymentId
            Return New ProductionReportFilterResolver(
                startDate:=_startDate, endDate:=_endDate, companies:=_companies, Businesses:=_businesses, departments:=_departments,
                stampStates:=_stampStates, version:=Nothing, website:=Nothing, productName:=Nothing,
                employeeCategories:=_employeeCategories, employmentStates:=_employmentStates,
                showDeleted:=False, businessId:=If(_businesses.Count() = 1, _businesses.First(), Guid.Empty), planStates:=_planStates,
                events:=If(_preset.EventId.HasValue, {_preset.EventId.Value}, New Guid() {}),
                displayEvents:=False, displayPlans:=False, showBreak:=False, showStamptimes:=False,
                useSelectedEmployment:=employmentId.HasValue, selectedEmploymentId:=If(employmentId, Guid.Empty),
                dateFilter:=Nothing, defaultApplicabilities:=False, printAssignments:=False, fromPlans:=False, onlyFilterPlans:=False,
                showBusinessShort:=False, showWorkplaceShort:=False, showActivityShort:=False, showUntilTime:=False,
                employeeWeekplanPlanReportTemplate:=Nothing,
                firstGroup:=GetGroup(GroupAvailability.IntermediateGroup1), secondGroup:=GetGroup(GroupAvailability.IntermediateGroup2),
                thirdGroup:=GetGroup(GroupAvailability.DetailHeader), fourthGroup:=GetGroup(GroupAvailability.DetailGroup),
                filterSpan:=Nothing, filterTimes:=Nothing, reservationId:=_preset.ReservationId, dateAssignment:=Nothing,
                showDayinfos:=False, eventId:=_preset.EventId, showNoteText:=False, taskId:=_preset.TaskId, subreports:=_subreports,
                MeetingId:=_preset.MeetingId, noteLinkId:=_preset.NoteLinkId, noteLinkType:=_preset.NoteLinkTyp, noteListTyp:=Nothing,
                simpleListLinkId:=_preset.SimpleListLinkId, simpleListLinkTyp:=_preset.SimpleListLinkTyp, selectedItems:=_selectedItems,
                worktimeId:=_preset.WorktimeId, groupByShifts:=False, filterEmploymentPeriod:=False, pageBreakAfterBusinessHeaderGroup:=False,
                showHours:=False, nettoHours:=False, sortFieldCollection:=_sortCollections.FirstOrDefault(), showPlanState:=False)
        End Function

    End Class
End Namespace
