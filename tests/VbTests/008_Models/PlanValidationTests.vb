Imports Models.Plans
Imports Models.Plans.Validation
Imports Xunit

Namespace ModelsTests
    Public Class PlanValidationTests

        Private Class PlanInfo
            Implements IAdditionalPlanInformation
            Public Property NextPlan As IPlanValidationSource Implements IAdditionalPlanInformation.NextPlan
            Public Property PreviousPlan As IPlanValidationSource Implements IAdditionalPlanInformation.PreviousPlan
            Public Property WeeklyWorkedHours As Double Implements IAdditionalPlanInformation.WeeklyWorkedHours
            Public Property MonthlyWorkedHours As Double Implements IAdditionalPlanInformation.MonthlyWorkedHours
        End Class

        ''' <summary>
        ''' Age is nullable so that a test can leave it unset.
        ''' </summary>
        Private Class EmploymentInfo
            Implements IPlanValidationEmploymentInfo
            Public Property EmploymentId As Guid Implements IPlanValidationEmploymentInfo.EmploymentId
            Public Property Age As Integer? Implements IPlanValidationEmploymentInfo.Age
            Public Property MonthlyHours As Double Implements IPlanValidationEmploymentInfo.MonthlyHours
            Public Property WeeklyHours As Double Implements IPlanValidationEmploymentInfo.WeeklyHours
        End Class

        ''' <summary>
        ''' Day is taken from the date part of from.
        ''' </summary>
        Private Shared Function NewPlan(from As Date, until As Date, hours As Double, break As Double) As Plan
            Return New Plan() With {.Day = from.Date, .From = from, .Until = until, .Hours = hours, .Break = break}
        End Function

        <Fact>
        Public Sub RuleAppliesOnlyWhenAgeAndDailyHoursComponentsAllApply()
            ' Both components must apply. The plan lasts 9 hours with a 0.5 hour break, and the
            ' daily-hours check is made with True as its third argument.
            Dim rule As New PlanValidationRule()
            rule.Components.Add(New AgeComponent(18, ComponentOperators.LessThan))
            rule.Components.Add(New DailyHoursComponent(8, ComponentOperators.GreaterThan, True))
            Dim plan = NewPlan(#2024-03-04 08:00#, #2024-03-04 17:00#, 9, 0.5)
            Dim info As New PlanInfo()

            ' Age 17 is under 18, and 9 − 0.5 = 8.5 hours exceeds 8, so the rule applies.
            Assert.True(rule.AppliesToPlan(plan, info, New EmploymentInfo() With {.Age = 17}))
            Assert.False(rule.AppliesToPlan(plan, info, New EmploymentInfo() With {.Age = 18}))
            ' Age 18 fails the strict less-than, and an unset age never satisfies the age
            ' component.
            Assert.False(rule.AppliesToPlan(plan, info, New EmploymentInfo()))
            plan.Break = 1
            ' Only the break changed: 9 − 1 = 8 hours is not above 8. This shows that with True
            ' the break is subtracted from the hours.
            Assert.False(rule.AppliesToPlan(plan, info, New EmploymentInfo() With {.Age = 17}))
            ' A rule without components does not apply to any plan.
            Assert.False(New PlanValidationRule().AppliesToPlan(plan, info, New EmploymentInfo() With {.Age = 17}))
        End Sub

        <Fact>
        Public Sub WeeklyHoursCompareTheWorkedWeekWithTheLimit()
            ' Plan and employment are Nothing, so this component reads only the weekly worked
            ' hours. 42 > 40 applies, while 40 does not, since the comparison is strict.
            Dim component As New WeeklyHoursComponent(40, ComponentOperators.GreaterThan)
            Assert.True(component.AppliesToPlan(Nothing, New PlanInfo() With {.WeeklyWorkedHours = 42}, Nothing))
            Assert.False(component.AppliesToPlan(Nothing, New PlanInfo() With {.WeeklyWorkedHours = 40}, Nothing))
        End Sub

        <Fact>
        Public Sub DistancesToNextAndPreviousPlanAreTheRestBetweenThem()
            ' The evening plan ends at 22:00 and the morning plan starts at 06:00, an 8-hour rest,
            ' which is less than 11.
            Dim evening = NewPlan(#2024-03-04 14:00#, #2024-03-04 22:00#, 8, 0)
            Dim morning = NewPlan(#2024-03-05 06:00#, #2024-03-05 14:00#, 8, 0)
            Dim tooShort As New DistanceToNextPlanComponent(11, ComponentOperators.LessThan)
            Dim tooShortBefore As New DistanceToPreviousPlanComponent(11, ComponentOperators.LessThan)

            Assert.True(tooShort.AppliesToPlan(evening, New PlanInfo() With {.NextPlan = morning}, Nothing))
            Assert.True(tooShortBefore.AppliesToPlan(morning, New PlanInfo() With {.PreviousPlan = evening}, Nothing))
            ' Without a next plan there is no distance, and the component does not apply.
            Assert.False(tooShort.AppliesToPlan(evening, New PlanInfo(), Nothing))
            morning.From = #2024-03-05 10:00#
            ' With a 10:00 start the rest is 12 hours, not less than 11, in both directions.
            Assert.False(tooShort.AppliesToPlan(evening, New PlanInfo() With {.NextPlan = morning}, Nothing))
            Assert.False(tooShortBefore.AppliesToPlan(morning, New PlanInfo() With {.PreviousPlan = evening}, Nothing))
            ' A next plan that starts before this one ends is an overlap, not a short rest.
            morning.From = #2024-03-04 21:00#
            Assert.False(tooShort.AppliesToPlan(evening, New PlanInfo() With {.NextPlan = morning}, Nothing))
            ' The additional information must not be Nothing for the distance components.
            Assert.Throws(Of ArgumentNullException)(Function() tooShort.AppliesToPlan(evening, Nothing, Nothing))
        End Sub

        <Fact>
        Public Sub StartAndEndLimitsCompareTheTimeOfDay()
            Dim early = NewPlan(#2024-03-04 05:00#, #2024-03-04 13:00#, 8, 0)
            Dim late = NewPlan(#2024-03-04 06:00#, #2024-03-04 20:30#, 14.5, 0)
            Dim startsBefore6 As New PlanStartedBeforeComponent(New TimeSpan(6, 0, 0))
            Dim endsAfter20 As New PlanEndedAfterComponent(New TimeSpan(20, 0, 0))

            Assert.True(startsBefore6.AppliesToPlan(early, Nothing, Nothing))
            ' The start exactly at 06:00 does not count as before 06:00.
            Assert.False(startsBefore6.AppliesToPlan(late, Nothing, Nothing))
            Assert.False(endsAfter20.AppliesToPlan(early, Nothing, Nothing))
            Assert.True(endsAfter20.AppliesToPlan(late, Nothing, Nothing))
            ' With Until cleared, the end check no longer applies.
            late.Until = Nothing
            Assert.False(endsAfter20.AppliesToPlan(late, Nothing, Nothing))
        End Sub

        <Fact>
        Public Sub EmploymentIsOkOnlyInsideTheDatesOfItsState()
            Dim day = #2024-06-15#
            ' The first argument selects which dates count. With 2, the first two dates must
            ' enclose the day: an open end is fine, but ending on 2024-05-31 is not.
            Assert.True(Models.Validation.Employments.IsEmploymentOk(2, #2024-01-01#, Nothing, Nothing, Nothing, day))
            Assert.False(Models.Validation.Employments.IsEmploymentOk(2, #2024-01-01#, #2024-05-31#, Nothing, Nothing, day))
            ' With 4, the last two dates decide. June 1–30 covers the day, even though the first
            ' date lies in 2025.
            Assert.True(Models.Validation.Employments.IsEmploymentOk(4, #2025-01-01#, Nothing, #2024-06-01#, #2024-06-30#, day))
            Assert.False(Models.Validation.Employments.IsEmploymentOk(4, Nothing, Nothing, #2024-07-01#, Nothing, day))
            ' With 1 and no dates, the employment is not OK.
            Assert.False(Models.Validation.Employments.IsEmploymentOk(1, Nothing, Nothing, Nothing, Nothing, day))
        End Sub

        <Fact>
        Public Sub EndLimitCountsAPlanThatEndsAfterMidnight()
            ' The plan ends at 00:30 on the next day. That time of day is before 20:00, yet the
            ' check counts it as ending after 20:00, so the end date is taken into account.
            Dim night = NewPlan(#2024-03-04 18:00#, #2024-03-05 00:30#, 6.5, 0)
            Assert.True(New PlanEndedAfterComponent(New TimeSpan(20, 0, 0)).AppliesToPlan(night, Nothing, Nothing))
        End Sub

    End Class
End Namespace
