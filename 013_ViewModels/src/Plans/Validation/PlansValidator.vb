' Validates a set of work plans against each other and against cached employment data, producing
' overlap, rule, contract-hours and usability results per plan. Callers first fill the caches
' through RefreshPlanValidationCaches or AddEmploymentDataToCacheIfNecessary, which load on a
' background thread and then store plans outside the set, employment infos and priority-ordered
' rules in instance fields. GetPlanValidationProblems merges the given plans with the cached ones,
' sorts them by employment and time, and derives each plan's neighbours and weekly and monthly
' totals in FillPlanInfos. The four checks then read those derived infos and the cached employment
' data. A plan whose employment is not cached gets no rule or usability finding and a contract
' result of None.
Imports Models.Employees
Imports Models.Plans
Imports Models.Plans.Validation

Namespace Plans.Validation
''' <summary>
''' Instances are stateful: results depend on the last cache load, and the caches are plain
''' collections that the async loaders mutate or replace.
''' </summary>
Public Class PlansValidator
    Private _dataSource As IPlansValidationDataSource

    ''' <summary>
    ''' Plans loaded from the data source for the cached employments. They are merged with the
    ''' caller's plans so that totals, neighbours and overlaps see the whole window.
    ''' AddEmploymentDataToCacheIfNecessary appends to this list and RefreshPlanValidationCaches
    ''' replaces it.
    ''' </summary>
    Private _employmentPlansNotInEvent As New List(Of Models.Plans.Plan)()
    ''' <summary>
    ''' Employment and usability data keyed by employment id. A plan whose employment is missing
    ''' here skips the rule, usability and contract checks.
    ''' </summary>
    Private _employmentInformation As New Dictionary(Of Guid, EmploymentInfo)()
    ''' <summary>
    ''' Rules sorted by ascending Priority when loaded. Only RefreshPlanValidationCaches fills this,
    ''' so calls to AddEmploymentDataToCacheIfNecessary leave it as it was.
    ''' </summary>
    Private _validationRules As New List(Of PlanValidationRule)()

    Public Sub New(dataSource As IPlansValidationDataSource)
        If dataSource Is Nothing Then Throw New ArgumentNullException("dataSource")
        _dataSource = dataSource
    End Sub


    Public Function GetPlanValidationProblems(sourcePlans As IEnumerable(Of IPlanValidationSource)) As ValidationsResult
        ' Null or empty input returns the shared Empty instance, so every such call gets the same
        ' collections. The early exit also guarantees that FillPlanInfos receives at least one
        ' plan.
        If sourcePlans Is Nothing OrElse sourcePlans.Count = 0 Then Return [Empty]

        ' Union drops duplicates by equality. Sorting by employment, then From and Until, makes
        ' each employment's plans a contiguous run, which FillPlanInfos needs for its neighbour
        ' links and its week and month buckets.
        Dim allPlans As List(Of IPlanValidationSource) = (From x In sourcePlans.Union(_employmentPlansNotInEvent)
                                                          Order By x.EmploymentId, x.From, x.Until).ToList()
        ' Infos are computed over all plans, cached ones included, so totals count hours outside
        ' the caller's set; only the source plans are checked afterwards.
        Dim additionalPlanInfos As Dictionary(Of Guid, AdditionalPlanInfo) = FillPlanInfos(sourcePlans, allPlans)

        ' Overlaps use the merged list directly and need no employment cache.
        Dim overlappings As Dictionary(Of Guid, PlanOverlappingResult) = CalculateOverlappings(sourcePlans, allPlans)
        Dim ruleViolations As Dictionary(Of Guid, PlanValidationRule) = GetFirstRuleViolations(sourcePlans, additionalPlanInfos)
        Dim contractViolations As Dictionary(Of Guid, ContractViolationTypes) = GetContractViolations(sourcePlans, additionalPlanInfos)

        Return New ValidationsResult() With {
            .ContractViolations = contractViolations,
            .Overlappings = overlappings,
            .RuleViolations = ruleViolations,
            .UsabilityViolations = GetUsabilityViolations(sourcePlans)
            }
    End Function

    ''' <summary>
    ''' A single pass over the sorted list links each plan to its same-employment neighbours and
    ''' assigns week and month totals. Infos are collected into open week and month buckets; when
    ''' the calendar week, the month or the employment changes, the running total is written into
    ''' every info of the closed bucket. Example: one employment with a plan of 8 hours minus a 0.5
    ''' break and a next-day plan of 6 hours in the same week gives both infos WeeklyWorkedHours
    ''' 13.5.
    ''' </summary>
    Private Function FillPlanInfos(sourcePlans As IEnumerable(Of IPlanValidationSource), allSortedPlans As List(Of IPlanValidationSource)) As Dictionary(Of Guid, AdditionalPlanInfo)
        Dim result As New Dictionary(Of Guid, AdditionalPlanInfo)(allSortedPlans.Count)
        Dim weekInfos As New List(Of AdditionalPlanInfo)(7)
        Dim monthInfos As New List(Of AdditionalPlanInfo)(31)

        Dim previousPlan As IPlanValidationSource = Nothing
        ' Indexing element 0 is valid only because GetPlanValidationProblems returns early on
        ' empty input. Seeding from the first plan means the first iteration closes no bucket.
        Dim previousEmploymentId As Guid = allSortedPlans(0).EmploymentId
        Dim previousStartOfMonth As Date = New Date(allSortedPlans(0).Day.Year, allSortedPlans(0).Day.Month, 1)
        Dim previousWeek As Integer = allSortedPlans(0).Day.GetCalendarWeek()

        Dim weeklyHours As Double = 0
        Dim monthlyHours As Double = 0
        For i = 0 To allSortedPlans.Count - 1
            Dim plan As IPlanValidationSource = allSortedPlans(i)
            Dim info As New AdditionalPlanInfo()
            ' Neighbours are set only within the same employment, so the first and last plan of
            ' each employment run keep Nothing.
            If previousPlan IsNot Nothing AndAlso previousPlan.EmploymentId = plan.EmploymentId Then
                info.PreviousPlan = allSortedPlans(i - 1)
            End If
            If i < allSortedPlans.Count - 1 AndAlso allSortedPlans(i + 1).EmploymentId = plan.EmploymentId Then
                info.NextPlan = allSortedPlans(i + 1)
            End If

            Dim currentWeek = plan.Day.GetCalendarWeek()
            ' Buckets are bounded by changes between consecutive sorted plans. An employment
            ' change always closes them, so hours of different employments never mix even within
            ' the same week.
            If currentWeek <> previousWeek OrElse plan.EmploymentId <> previousEmploymentId Then
                'whenever the week changes calculate the weekly hours of the last week
                For index = 0 To weekInfos.Count - 1
                    weekInfos(index).WeeklyWorkedHours = weeklyHours
                Next

                weekInfos.Clear()
                weeklyHours = 0
            End If

            Dim currentStartOfMonth = New Date(plan.Day.Year, plan.Day.Month, 1)
            ' A month is identified by the first day of the plan's month, so year and month are
            ' compared together.
            If currentStartOfMonth <> previousStartOfMonth OrElse plan.EmploymentId <> previousEmploymentId Then
                'whenever the month changes calculate the monthly hours of the last month
                For index = 0 To monthInfos.Count - 1
                    monthInfos(index).MonthlyWorkedHours = monthlyHours
                Next

                monthlyHours = 0
                monthInfos.Clear()
            End If

            ' Net hours are the plan hours minus the break, and the same value feeds both running
            ' totals.
            Dim hours = plan.Hours - plan.Break
            weeklyHours += hours
            monthlyHours += hours

            ' The same info object sits in both buckets, so setting totals later updates the
            ' dictionary entry by reference.
            weekInfos.Add(info)
            monthInfos.Add(info)

            ' Dictionary.Add throws ArgumentException if two plans in the merged list share a
            ' PlanId.
            result.Add(plan.PlanId, info)
            previousPlan = plan
            previousEmploymentId = plan.EmploymentId
            previousWeek = currentWeek
            previousStartOfMonth = currentStartOfMonth
        Next

        ' The final week and month buckets are never closed by a change inside the loop, so their
        ' totals are written here.
        For index = 0 To weekInfos.Count - 1
            weekInfos(index).WeeklyWorkedHours = weeklyHours
        Next
        For index = 0 To monthInfos.Count - 1
            monthInfos(index).MonthlyWorkedHours = monthlyHours
        Next

        Return result
    End Function

    ''' <summary>
    ''' Each source plan is compared with every other plan of the same employment, cached ones
    ''' included, and is recorded only if at least one comparison sets a start or end flag. Plans
    ''' with an empty employment id are not checked, and a group with a count of one means the plan
    ''' has no siblings.
    ''' </summary>
    Private Shared Function CalculateOverlappings(sourcePlans As IEnumerable(Of IPlanValidationSource), allPlans As IEnumerable(Of IPlanValidationSource)) As Dictionary(Of Guid, PlanOverlappingResult)
        Dim result As New Dictionary(Of Guid, PlanOverlappingResult)()
        Dim plans = From p In allPlans
                    Group p By EmploymentId = p.EmploymentId Into Group
        Dim dic = plans.ToDictionary(Function(x) x.EmploymentId, Function(x) x.Group.ToList())
        Dim overlaps As List(Of IPlanValidationSource) = Nothing
        For Each plan In sourcePlans
            If plan.EmploymentId <> Guid.Empty AndAlso dic.TryGetValue(plan.EmploymentId, overlaps) AndAlso overlaps.Count <> 1 Then
                Dim startCount As Integer = 0
                Dim endCount As Integer = 0
                Dim overlappings As New List(Of PlanOverlapDetails)()
                For Each overlap In overlaps
                    ' Reference comparison skips the plan itself.
                    If overlap IsNot plan Then
                        ' The other plan is passed as the interval and the current plan as the
                        ' time period, so the flags are from the current plan's point of view.
                        Dim overlappingType As OverlappingTypes = GetOverlappingType(overlap.From, overlap.Until, plan.From, plan.Until)
                        If overlappingType.HasFlag(OverlappingTypes.StartTime) Then startCount += 1
                        If overlappingType.HasFlag(OverlappingTypes.EndTime) Then endCount += 1
                        If overlappingType <> OverlappingTypes.None Then overlappings.Add(New PlanOverlapDetails() With {
                        .OverlappingPlanId = overlap.PlanId,
                        .OverlappingType = overlappingType
                        })
                    End If
                Next
                ' startCount and endCount only feed these two booleans; every comparison with a
                ' type other than None was already added to the details list.
                If startCount > 0 OrElse endCount > 0 Then
                    Dim overlappingResult As New PlanOverlappingResult() With {
                    .PlanId = plan.PlanId,
                    .IsEndOverlapping = endCount > 0,
                    .IsStartOverlapping = startCount > 0,
                    .Overlappings = overlappings
                    }
                    result.Add(plan.PlanId, overlappingResult)
                End If
            End If
        Next


        Return result
    End Function

    ''' <summary>
    ''' Classifies how the time period (the current plan) relates to the interval (the other plan).
    ''' A missing bound means open-ended, and a period open at both ends never overlaps. With both
    ''' periods bounded the test is strict, so touching periods such as 10:00–14:00 and 14:00–16:00
    ''' give None. Against an interval of 10:00–14:00, a period of 08:00–12:00 gives EndTime,
    ''' 12:00–16:00 gives StartTime, and 11:00–13:00 or 09:00–16:00 give both flags.
    ''' </summary>
    Private Shared Function GetOverlappingType(intervalStart As Date?, intervalEnd As Date?, timeStart As Date?, timeEnd As Date?) As OverlappingTypes
        If timeStart.HasValue = False And timeEnd.HasValue = False Then Return OverlappingTypes.None 'Given time period is the whole duration - no overlapping possible
        If intervalStart.HasValue = False And intervalEnd.HasValue = False Then Return OverlappingTypes.None 'Interval period is the whole duration - no overlapping possible

        ' With only a lower interval bound, the period's start decides, or its end when the start
        ' is missing. A value at or after the bound gives StartTime; otherwise a missing end, or
        ' an end after the bound, gives EndTime.
        If intervalStart.HasValue AndAlso intervalEnd.HasValue = False Then
            'interval period only has lower bound
            Return If(intervalStart <= If(timeStart IsNot Nothing, timeStart, timeEnd), OverlappingTypes.StartTime, If(timeEnd Is Nothing OrElse intervalStart < timeEnd, OverlappingTypes.EndTime, OverlappingTypes.None))
        ElseIf intervalStart.HasValue = False AndAlso intervalEnd.HasValue Then
            'interval period only has upper bound
            Return If(If(timeStart IsNot Nothing, timeStart, timeEnd) < intervalEnd, OverlappingTypes.EndTime, OverlappingTypes.None)
        Else
            'both bounds are set
            If timeStart.HasValue AndAlso timeEnd.HasValue Then
                'the given time period has both lower and upper bound
                If timeStart < intervalEnd And timeEnd > intervalStart Then
                    'detect period overlappings
                    If timeStart <= intervalStart And timeEnd <= intervalEnd Then
                        Return OverlappingTypes.EndTime
                    ElseIf timeStart <= intervalStart And timeEnd > intervalEnd Then
                        ' Containment in either direction returns both flags, so a caller cannot
                        ' tell the two cases apart from the flags alone.
                        Return (OverlappingTypes.StartTime Or OverlappingTypes.EndTime)
                    ElseIf timeStart > intervalStart And timeEnd <= intervalEnd Then
                        Return (OverlappingTypes.StartTime Or OverlappingTypes.EndTime)
                    Else
                        Return OverlappingTypes.StartTime
                    End If
                Else
                    Return OverlappingTypes.None
                End If
            ElseIf timeStart.HasValue Then
                'the given time period only has a lower bound
                Return If(timeStart < intervalEnd, OverlappingTypes.StartTime, OverlappingTypes.None)
            Else
                'the given time period only has an upper bound
                Return If(timeEnd > intervalStart, OverlappingTypes.EndTime, OverlappingTypes.None)
            End If
        End If
    End Function

    ''' <summary>
    ''' A plan whose activity, business, department and workplace all equal the employment's
    ''' defaults passes without checking usabilities. Any other plan needs at least one usability
    ''' that fits, so an employment with an empty usability list flags every non-default plan. Plans
    ''' whose employment is not cached are never flagged.
    ''' </summary>
    Private Function GetUsabilityViolations(sourcePlans As IEnumerable(Of IPlanValidationSource)) As HashSet(Of Guid)
        Dim result = New HashSet(Of Guid)()
        Dim employmentInfo As EmploymentInfo = Nothing
        For Each plan In sourcePlans
            If _employmentInformation.TryGetValue(plan.EmploymentId, employmentInfo) Then
                If Not (employmentInfo.Employment.DefaultActivity = plan.ActivityId AndAlso
                        employmentInfo.Employment.DefaultBusiness = plan.BusinessId AndAlso
                        employmentInfo.Employment.DefaultDepartment = plan.DepartmentId AndAlso
                        employmentInfo.Employment.DefaultWorkplace = plan.WorkplaceId) Then
                    If Not employmentInfo.Usabilities.Any(Function(x) IsUsabilityOk(plan, x)) Then
                        result.Add(plan.PlanId)
                    End If
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' A usability fits when the plan start lies within its optional validity bounds, when every
    ''' non-empty id on it equals the plan's, and when both plan start and plan end fall on one of
    ''' its day slots. Guid.Empty on the usability acts as a wildcard, and missing dates pass.
    ''' </summary>
    Private Shared Function IsUsabilityOk(plan As IPlanValidationSource, usability As EmploymentUsability) As Boolean
        Dim dateFromVaild As Boolean = If(usability.ValidFrom.HasValue AndAlso plan.From.HasValue, plan.From.Value >= usability.ValidFrom.Value, True)
        Dim dateUntilVaild As Boolean = If(usability.ValidUntil.HasValue AndAlso plan.From.HasValue, plan.From.Value <= usability.ValidUntil.Value, True)
        Dim visitVaild As Boolean = (usability.ActivityUID = Guid.Empty OrElse usability.ActivityUID = plan.ActivityId) AndAlso
                                    (usability.BusinessUID = Guid.Empty OrElse usability.BusinessUID = plan.BusinessId) AndAlso
                                    (usability.DepartmentUID = Guid.Empty OrElse usability.DepartmentUID = plan.DepartmentId) AndAlso
                                    (usability.WorkplaceUID = Guid.Empty OrElse usability.WorkplaceUID = plan.WorkplaceId)
        If dateFromVaild AndAlso dateUntilVaild AndAlso visitVaild Then
            ' Start and end are checked separately, so each may match a different day slot; a plan
            ' crossing midnight needs slots on both weekdays.
            Dim fromDayVaild As Boolean = If(plan.From.HasValue, HasUsabilityUsableDay(plan.From.Value, usability), True)
            Dim untilDayVaild As Boolean = If(plan.Until.HasValue, HasUsabilityUsableDay(plan.Until.Value, usability), True)
            Return fromDayVaild AndAlso untilDayVaild
        End If
        Return False
    End Function

    ''' <summary>
    ''' Day slot bounds are optional and inclusive. With a Monday slot from 08:00 to 17:00, a Monday
    ''' time of 17:00 passes and 17:01 fails. An empty Days list matches nothing.
    ''' </summary>
    Private Shared Function HasUsabilityUsableDay(time As Date, usability As EmploymentUsability) As Boolean
        Return usability.Days.Any(Function(x) x.DayOfWeek = time.DayOfWeek AndAlso
                                              If(x.From.HasValue, x.From.Value <= time.TimeOfDay, True) AndAlso
                                              If(x.Until.HasValue, x.Until.Value >= time.TimeOfDay, True))
    End Function

    ''' <summary>
    ''' For each source plan, returns the first rule in cached order whose AppliesToPlan is true.
    ''' Rules are sorted by ascending Priority when loaded, so the lowest Priority value wins. A
    ''' plan without an employment id, a cached employment or a derived info gets no entry, and an
    ''' empty rule cache yields an empty result.
    ''' </summary>
    Private Function GetFirstRuleViolations(sourcePlans As IEnumerable(Of IPlanValidationSource), infos As Dictionary(Of Guid, AdditionalPlanInfo)) As Dictionary(Of Guid, PlanValidationRule)

        Dim result As New Dictionary(Of Guid, PlanValidationRule)()
        If sourcePlans Is Nothing Then Return result
        Dim employmentInfo As EmploymentInfo = Nothing
        Dim info As AdditionalPlanInfo = Nothing
        For Each plan In sourcePlans
            If plan.EmploymentId <> Guid.Empty AndAlso _employmentInformation.TryGetValue(plan.EmploymentId, employmentInfo) AndAlso infos.TryGetValue(plan.PlanId, info) Then
                'Find first rule whose filters match
                For Each rule In _validationRules
                    If rule.AppliesToPlan(plan, info, employmentInfo) Then
                        result.Add(plan.PlanId, rule)
                        Exit For
                    End If
                Next
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Flags combine, so a plan over both limits carries WeeklyHoursExceeded Or
    ''' MonthlyHoursExceeded. The totals compared belong to the plan's whole week or month bucket,
    ''' so every plan in an exceeded week is flagged.
    ''' </summary>
    Private Function GetContractViolations(sourcePlans As IEnumerable(Of IPlanValidationSource), infos As Dictionary(Of Guid, AdditionalPlanInfo)) As Dictionary(Of Guid, ContractViolationTypes)
        Dim result As New Dictionary(Of Guid, ContractViolationTypes)()
        Dim planInfo As AdditionalPlanInfo = Nothing
        Dim employmentInfo As EmploymentInfo = Nothing
        For Each plan In sourcePlans
            ' Every source plan gets an entry, and None means no contract violation. The comparison
            ' is strict, so hours exactly at the contract limit pass.
            Dim type As ContractViolationTypes = ContractViolationTypes.None
            ' Without a cached employment or a derived info, the plan keeps None.
            If infos.TryGetValue(plan.PlanId, planInfo) AndAlso _employmentInformation.TryGetValue(plan.EmploymentId, employmentInfo) Then
                If planInfo.WeeklyWorkedHours > employmentInfo.WeeklyHours Then
                    type = type Or ContractViolationTypes.WeeklyHoursExceeded
                End If
                If planInfo.MonthlyWorkedHours > employmentInfo.MonthlyHours Then
                    type = type Or ContractViolationTypes.MonthlyHoursExceeded
                End If
            End If
            result.Add(plan.PlanId, type)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Loads one employment's plans in the widened window, together with its employment record and
    ''' usabilities. It runs synchronously and is called through Task.Run. The ids of this
    ''' employment's source plans are passed along with the plan query.
    ''' </summary>
    Private Function GetValidationCacheData(sourceIntervalStart As Date, sourceIntervalEnd As Date, employmentId As Guid,
                                            usedPlanIds As IEnumerable(Of Guid)) As Tuple(Of IList(Of Models.Plans.Plan), EmploymentInfo)

        Dim cacheMinDate = GetCacheMinDate(sourceIntervalStart)
        Dim cacheMaxDate = GetCacheMaxDate(sourceIntervalEnd)

        Dim plans As IList(Of Models.Plans.Plan) = _dataSource.Plans.GetPlans({employmentId}, cacheMinDate, cacheMaxDate, usedPlanIds)
        Dim employment As Employment = _dataSource.Employments.GetEmployment(employmentId)
        Dim usabilities As IList(Of EmploymentUsability) = _dataSource.EmploymentUsabilities.GetEmploymentUsabilities(employmentId, False)
        Dim employmentInfo As New EmploymentInfo With {
        .Employment = employment,
        .Usabilities = usabilities
        }
        Return New Tuple(Of IList(Of Models.Plans.Plan), EmploymentInfo)(plans, employmentInfo)
    End Function

    ''' <summary>
    ''' Batch variant for many employments. It also loads all validation rules ordered by ascending
    ''' Priority, which GetFirstRuleViolations relies on for first-match results.
    ''' </summary>
    Private Function GetValidationCacheData(sourceIntervalStart As Date, sourceIntervalEnd As Date, employmentIds As IEnumerable(Of Guid),
                                            usedPlanIds As IEnumerable(Of Guid)) As Tuple(Of List(Of Models.Plans.Plan), Dictionary(Of Guid, EmploymentInfo), List(Of PlanValidationRule))

        Dim cacheMinDate = GetCacheMinDate(sourceIntervalStart)
        Dim cacheMaxDate = GetCacheMaxDate(sourceIntervalEnd)

        Dim plans As List(Of Models.Plans.Plan) = _dataSource.Plans.GetPlans(employmentIds, cacheMinDate, cacheMaxDate, usedPlanIds).ToList()
        Dim employments As IEnumerable(Of Employment) = _dataSource.Employments.GetEmployments(employmentIds)
        Dim usabilities = (From usability In _dataSource.EmploymentUsabilities.GetEmploymentUsabilities(employmentIds, True)
                           Group usability By usability.EmploymentUID Into Group).ToDictionary(Function(x) x.EmploymentUID, Function(x) x.Group.ToList())
        ' Employments without usabilities all share this one empty list instance.
        Dim noUsabilities As New List(Of EmploymentUsability)()
        ' ToDictionary throws if the returned employments contain a duplicate EmploymentUID.
        Dim employmentsInfo = (From employment In employments
                               Select info = New EmploymentInfo With {
                                 .Employment = employment,
                                 .Usabilities = If(usabilities.ContainsKey(employment.EmploymentUID), usabilities(employment.EmploymentUID), noUsabilities)
                                 }).ToDictionary(Function(x) x.Employment.EmploymentUID, Function(x) x)

        Dim rules = (From rule In _dataSource.PlanValidationRules.GetValidationRules()
                     Order By rule.Priority).ToList()
        Return New Tuple(Of List(Of Models.Plans.Plan), Dictionary(Of Guid, EmploymentInfo), List(Of PlanValidationRule))(plans, employmentsInfo, rules)
    End Function

    ''' <summary>
    ''' Takes the earliest of the day before the event start, the first day of its week and the
    ''' first day of its month, so the loaded plans cover the whole week and month that
    ''' FillPlanInfos totals. Example: a start on the first of a month gives the last day of the
    ''' previous month, unless the week began even earlier.
    ''' </summary>
    Private Shared Function GetCacheMinDate(eventStart As Date) As Date
        Dim result As Date = eventStart.Date.AddDays(-1)
        Dim firstWeekDay As Date = eventStart.GetFirstDayOfWeek()
        If firstWeekDay < result Then result = firstWeekDay
        Dim firstMonthDay As Date = New Date(eventStart.Year, eventStart.Month, 1)
        If firstMonthDay < result Then result = firstMonthDay
        Return result
    End Function
    ''' <summary>
    ''' Mirror of GetCacheMinDate: takes the latest of the day after the end, the last day of its
    ''' week and the last day of its month.
    ''' </summary>
    Private Shared Function GetCacheMaxDate(eventEnd As Date) As Date
        Dim result As Date = eventEnd.Date.AddDays(1)
        Dim lastWeekDay As Date = eventEnd.GetLastDayOfWeek()
        If lastWeekDay > result Then result = lastWeekDay
        Dim lastMonthDay As Date = eventEnd.GetLastDayOfMonth()
        If lastMonthDay > result Then result = lastMonthDay
        Return result
    End Function

    ''' <summary>
    ''' Loads data for a single employment only if it is not cached yet, and leaves the rule cache
    ''' untouched.
    ''' </summary>
    Public Async Function AddEmploymentDataToCacheIfNecessary(employmentId As Guid, sourcePlans As IEnumerable(Of IPlanValidationSource), sourceIntervalStart As Date, sourceIntervalEnd As Date) As Task
        If Not _employmentInformation.ContainsKey(employmentId) Then
            'Update information for employment data
            Dim usedPlanIds As New List(Of Guid)(If(sourcePlans Is Nothing, 0, sourcePlans.Count))
            If sourcePlans IsNot Nothing Then
                For Each plan In sourcePlans
                    If plan.EmploymentId = employmentId Then
                        usedPlanIds.Add(plan.PlanId)
                    End If
                Next
            End If

            Dim cacheData As Tuple(Of IList(Of Models.Plans.Plan), EmploymentInfo) = Await Task.Run(Function() GetValidationCacheData(sourceIntervalStart, sourceIntervalEnd, employmentId, usedPlanIds))
            ' Checked again after the await because another call for the same employment may have
            ' finished in the meantime. Without this check, Add would throw on the duplicate key
            ' and the plans would be appended twice.
            If Not _employmentInformation.ContainsKey(employmentId) Then
                _employmentInformation.Add(employmentId, cacheData.Item2)
                ' Appends rather than replaces, so plans from earlier loads stay in the merged
                ' set.
                _employmentPlansNotInEvent.AddRange(cacheData.Item1)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reloads all three caches for every employment in sourcePlans and replaces them once the
    ''' background load completes. GetPlanValidationProblems should run after this task finishes;
    ''' otherwise it sees the previous or empty caches.
    ''' </summary>
    Public Async Function RefreshPlanValidationCaches(sourcePlans As IEnumerable(Of IPlanValidationSource), sourceIntervalStart As Date, sourceIntervalEnd As Date) As Task

        Dim usedPlanIds As New List(Of Guid)(If(sourcePlans Is Nothing, 0, sourcePlans.Count))
        Dim usedEmploymentIds As New HashSet(Of Guid)()
        If sourcePlans IsNot Nothing Then
            For Each plan In sourcePlans
                usedPlanIds.Add(plan.PlanId)
                usedEmploymentIds.Add(plan.EmploymentId)
            Next
            ' Guid.Empty is removed so no employment data is requested for it.
            usedEmploymentIds.Remove(Guid.Empty)
        End If

        Dim cacheData As Tuple(Of List(Of Models.Plans.Plan), Dictionary(Of Guid, EmploymentInfo), List(Of PlanValidationRule)) = Await Task.Run(Function() GetValidationCacheData(sourceIntervalStart, sourceIntervalEnd, usedEmploymentIds, usedPlanIds))
        ' The fields are given new instances instead of being mutated, so employments not in this
        ' set drop out of the cache.
        _employmentPlansNotInEvent = cacheData.Item1
        _employmentInformation = cacheData.Item2
        _validationRules = cacheData.Item3
    End Function
    ''' <summary>
    ''' Shared result for null or empty input, built once by the shared constructor; all instances
    ''' return the same object.
    ''' </summary>
    Private Shared Empty As ValidationsResult

    Shared Sub New()
        [Empty] = New ValidationsResult With {
        .ContractViolations = New Dictionary(Of Guid, ContractViolationTypes)(),
        .Overlappings = New Dictionary(Of Guid, PlanOverlappingResult)(),
        .RuleViolations = New Dictionary(Of Guid, PlanValidationRule)(),
        .UsabilityViolations = New List(Of Guid)()
        }
    End Sub
End Class
End Namespace
