' Aggregates an event's plans and worktimes into totals per cost center, per day and per 30-minute
' slot, plus overall net hours. Each view is a public list in first-seen order, backed by a
' private dictionary with the same key, so a repeated key updates the existing entry. AddPlan
' feeds plans into every view, while worktimes go through the separate overloads.
' SetEventInformationInSummaries only marks days already present, so it has to run last.
Imports Models.Events
Imports Models.Plans
Imports Models.Worktimes
Imports Plan = Models.Plans.Plan
Imports [Event] = Models.Events.Event
Namespace EventManagement.Demands
Friend Class SummaryCache

#Region "Properties - Hours"

    ''' <summary>
    ''' Sum of net plan hours (hours minus break) over all plans passed to AddPlan.
    ''' </summary>
    Public PlanHours As Double

    Public WorktimeHours As Double

    Public Costcenters As New List(Of DemandCostcenterSummary)

    Private _costcentersGrouped As New Dictionary(Of Guid, DemandCostcenterSummary)

#End Region

#Region "Properties - Days"

    Public Days As New List(Of DemandDaySummary)

    Private _daysGrouped As New Dictionary(Of DateTime, DemandDaySummary)

#End Region

#Region "Properties - Hourly"

    Public Hours As New List(Of DemandHourlySummary)

    Private _hoursGrouped As New Dictionary(Of DateTime, DemandHourlySummary)

#End Region

#Region "Public methods"

    Public Sub AddPlan(plan As Plan, selectedDay As Date)
        If (plan Is Nothing) Then
            Return
        End If

        AddToCostcenterSummary(plan)
        AddToDaySummary(plan)
        ' Only plans on the selected day are spread into half-hour slots; the other views take
        ' every plan.
        If (plan.Day = selectedDay) Then
            AddToHourlySummary(plan)
        End If

        PlanHours += (plan.Hours - plan.Break)
    End Sub

#End Region

#Region "Helpers - Costcenters"

    Public Sub AddToCostcenterSummary(plan As Plan)
        Dim costcenter As DemandCostcenterSummary = Nothing
        ' A cost center first seen through a plan keeps that plan's labels; a later worktime for
        ' it only adds ActualHours.
        If (_costcentersGrouped.TryGetValue(plan.CostcenterId, costcenter) = False) Then
            costcenter = New DemandCostcenterSummary() With {
                .CostcenterId = plan.CostcenterId,
                .CostcenterName = plan.CostcenterName,
                .CostcenterColor = plan.CostcenterColor,
                .CostcenterSortId = plan.CostcenterSortId
            }
            Costcenters.Add(costcenter)
            _costcentersGrouped.Add(plan.CostcenterId, costcenter)
        End If

        costcenter.PlannedHours += (plan.Hours - plan.Break)
    End Sub

    Public Sub AddToCostcenterSummary(time As Worktime)
        Dim costcenter As DemandCostcenterSummary = Nothing
        If (_costcentersGrouped.TryGetValue(time.CostcenterId, costcenter) = False) Then
            costcenter = New DemandCostcenterSummary() With {
                .CostcenterId = time.CostcenterId,
                .CostcenterName = time.CostcenterName,
                .CostcenterColor = time.CostcenterColor,
                .CostcenterSortId = time.CostcenterSortId
            }
            Costcenters.Add(costcenter)
            _costcentersGrouped.Add(time.CostcenterId, costcenter)
        End If

        ' Example: 6.5 worked hours with a 0.5 break adds 6 to this cost center and to
        ' WorktimeHours.
        Dim workedHours = (time.WorkedHours - time.Break)
        costcenter.ActualHours += workedHours
        WorktimeHours += workedHours
    End Sub

#End Region

#Region "Helpers - Days"

    Public Sub AddToDaySummary(plan As Plan)
        Dim day As DemandDaySummary = Nothing
        ' Plans and worktimes share one entry per Day value, so a day with only worktimes still
        ' appears with zero planned figures.
        If (_daysGrouped.TryGetValue(plan.Day, day) = False) Then
            day = New DemandDaySummary() With {
                .Day = plan.Day
            }
            Days.Add(day)
            _daysGrouped.Add(plan.Day, day)
        End If

        Dim hours = (plan.Hours - plan.Break)
        ' Costs acts as a rate per net hour: 8 hours, a 0.5 break and Costs 20 give 7.5 hours and
        ' 150.
        day.PlannedCosts += (plan.Costs * hours)
        day.PlannedHours += hours
        day.Plans += 1
        ' For a Guid, Nothing means Guid.Empty, so plans without an employment stay out of the
        ' distinct set.
        If (plan.EmploymentId <> Nothing) Then day.PlannedEmploymentIds.Add(plan.EmploymentId)
    End Sub

    Public Sub AddToDaySummary(time As Worktime)
        Dim day As DemandDaySummary = Nothing
        If (_daysGrouped.TryGetValue(time.Day, day) = False) Then
            day = New DemandDaySummary() With {
                .Day = time.Day
            }
            Days.Add(day)
            _daysGrouped.Add(time.Day, day)
        End If

        Dim hours = (time.WorkedHours - time.Break)
        day.ActualCosts += (time.CostsFactor * hours)
        day.ActualHours += hours
    End Sub

#End Region

#Region "Helpers - Hours"

    Public Sub AddToHourlySummary(plan As Plan)
        If (plan.From Is Nothing) Then
            Return
        End If

        If (plan.Until Is Nothing) Then
            Return
        End If

        ' Drops seconds and minutes so slots start on the full hour, e.g. 08:47:15 becomes
        ' 08:00:00.
        Dim fromTime = plan.From.Value.AddSeconds(-plan.From.Value.Second).AddMinutes(-plan.From.Value.Minute)

        Dim hour As DemandHourlySummary = Nothing
        ' The end is inclusive: a plan from 08:47 to 10:00 counts in the 08:00, 08:30, 09:00,
        ' 09:30 and 10:00 slots.
        Do While (fromTime <= plan.Until.Value)
            If ((_hoursGrouped.TryGetValue(fromTime, hour) = False)) Then
                hour = New DemandHourlySummary() With {
                    .Time = fromTime
                }
                Hours.Add(hour)
                _hoursGrouped.Add(fromTime, hour)
            End If
            ' Planned counts plans per slot; PlannedEmployments counts only plans that carry an
            ' employment id.
            hour.Planned += 1
            If (plan.EmploymentId <> Nothing) Then
                hour.PlannedEmployments += 1
            End If

            fromTime = fromTime.AddMinutes(30)
        Loop
    End Sub

    Public Sub AddToHourlySummary(worktime As Worktime)
        ' Only a worktime without WorkEnd is skipped; WorkStart is used directly.
        If (worktime.WorkEnd Is Nothing) Then
            Return
        End If

        ' Uses the same hour truncation and inclusive 30-minute steps as the plan overload, so
        ' both fill the same slot keys.
        Dim fromTime = worktime.WorkStart.AddSeconds(-worktime.WorkStart.Second).AddMinutes(-worktime.WorkStart.Minute)

        Dim hour As DemandHourlySummary = Nothing
        Do While (fromTime <= worktime.WorkEnd.Value)
            If ((_hoursGrouped.TryGetValue(fromTime, hour) = False)) Then
                hour = New DemandHourlySummary() With {
                    .Time = fromTime
                }
                Hours.Add(hour)
                _hoursGrouped.Add(fromTime, hour)
            End If
            hour.Worked += 1

            fromTime = fromTime.AddMinutes(30)
        Loop
    End Sub

#End Region

#Region "Public methods"

    Public Sub SetEventInformationInSummaries(ev As [Event])
        If (ev Is Nothing) Then
            Return
        End If

        SetDayInformation(ev)
    End Sub

    Private Sub SetDayInformation(ev As [Event])
        For Each day As DemandDaySummary In Me.Days
            day.IsEventDay = (day.Day >= ev.EventStart AndAlso day.Day <= ev.EventEnd)
            ' A preparation day runs from PreparationStart up to but excluding EventStart; with
            ' preparation from the 3rd and the event from the 5th, the 3rd and 4th are flagged.
            Dim isPreparationDay As Boolean = (ev.PreparationStart IsNot Nothing AndAlso ev.PreparationStart.Value <= day.Day AndAlso ev.EventStart > day.Day)
            ' The follow-up window runs after EventEnd up to PreparationEnd inclusive and sets the
            ' same IsPreparationDay flag.
            Dim isFollowUpDay As Boolean = (ev.PreparationEnd IsNot Nothing AndAlso ev.PreparationEnd.Value >= day.Day AndAlso ev.EventEnd < day.Day)
            day.IsPreparationDay = (isPreparationDay OrElse isFollowUpDay)
        Next
    End Sub

#End Region

End Class
End Namespace
