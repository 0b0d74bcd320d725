' Builds a fixed set of plan validation rules in code and hands them out through the plan
' validation rules repository interface. Each rule is a PlanValidationRule with a name,
' description, priority and a type of Violation or Warning. Each rule also carries a Components
' list of age, hour, time-of-day or rest-gap components, each built from a threshold and a
' ComponentOperators value. The class keeps no state, so every call builds new rule objects with
' new Guid ids.
Imports Models.Plans.Validation

Namespace Plans
''' <summary>
''' Holds no fields, so one instance can serve any number of calls, and each call returns results
''' independent of the others.
''' </summary>
Public Class ValidationRulesRepository
    Implements Models.Plans.IPlanValidationRulesRepository


    ''' <summary>
    ''' Returns a new List exposed as IList, so a caller that sorts, filters or adds to it changes
    ''' only its own copy and never what later calls return.
    ''' </summary>
    Public Function GetValidationRules() As IList(Of PlanValidationRule) Implements Models.Plans.IPlanValidationRulesRepository.GetValidationRules

        ' Rules appear in the list in the order they are added below, which is ascending Priority:
        ' Violations take 1 to 14 and Warnings take 15 to 17.
        Dim rules As New List(Of PlanValidationRule)

        ' One variable is reused for every rule, and each reassignment uses New, so Components.Add
        ' calls on a later rule never reach a rule already added to the list.
        Dim rule As New PlanValidationRule With {.Description = "Absolutes Beschäftigungsverbot", .Id = Guid.NewGuid(), .Name = "Absolutes Beschäftigungsverbot", .Priority = 1, .Type = ValidationRuleTypes.Violation}

        ' This rule has a single age component and no hours or time component, unlike every later
        ' rule.
        rule.Components.Add(New AgeComponent(12, ComponentOperators.LessThanOrEqual))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Tägliche Arbeitszeit überschreitet 10 Stunden", .Id = Guid.NewGuid(), .Name = "Tägliche Arbeitszeit >= 18", .Priority = 2, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(18, ComponentOperators.GreaterThanOrEquals))
        ' The third argument is True here and in the other daily-hours rules, except the rules
        ' with priorities 5 and 6, which pass False.
        rule.Components.Add(New DailyHoursComponent(10, ComponentOperators.GreaterThan, True))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Tägliche Arbeitszeit überschreitet 8,5 Stunden", .Id = Guid.NewGuid(), .Name = "Tägliche Arbeitszeit", .Priority = 3, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(15, ComponentOperators.GreaterThanOrEquals))
        ' Bounds age from both sides with 15 and GreaterThanOrEquals, and 18 and LessThan. Other
        ' rules write their upper bound as 17 with LessThanOrEqual, so check both styles when
        ' changing a band.
        rule.Components.Add(New AgeComponent(18, ComponentOperators.LessThan))
        rule.Components.Add(New DailyHoursComponent(8.5, ComponentOperators.GreaterThan, True))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Tägliche Arbeitszeit überschreitet 2 Stunden", .Id = Guid.NewGuid(), .Name = "Tägliche Arbeitszeit", .Priority = 4, .Type = ValidationRuleTypes.Violation}

        ' Adds the upper age bound before the lower one. The position in Components only reflects
        ' the order of the Add calls.
        rule.Components.Add(New AgeComponent(14, ComponentOperators.LessThanOrEqual))
        rule.Components.Add(New AgeComponent(13, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New DailyHoursComponent(2, ComponentOperators.GreaterThan, True))

        rules.Add(rule)


        rule = New PlanValidationRule With {.Description = "Schichtzeit überschreitet 10 Stunden", .Id = Guid.NewGuid(), .Name = "Schichtzeit", .Priority = 5, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(15, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(17, ComponentOperators.LessThanOrEqual))
        ' Same threshold and operator as the priority 2 rule, but the third argument is False and
        ' the age band is 15 to 17.
        rule.Components.Add(New DailyHoursComponent(10, ComponentOperators.GreaterThan, False))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Tägliche Freizeit unterschreitet 12 Stunden", .Id = Guid.NewGuid(), .Name = "Tägliche Freizeit", .Priority = 6, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(14, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(17, ComponentOperators.LessThanOrEqual))
        ' Uses DailyHoursComponent with GreaterThan and 12 for a free-time rule, with the third
        ' argument False as in the rule above.
        rule.Components.Add(New DailyHoursComponent(12, ComponentOperators.GreaterThan, False))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Die Arbeitszeit beginnt vor 06:00 Uhr", .Id = Guid.NewGuid(), .Name = "Arbeitsbeginn", .Priority = 7, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(15, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(17, ComponentOperators.LessThanOrEqual))
        ' TimeSpan(06, 00, 0) is 6 hours, 0 minutes, 0 seconds. The leading zero has no effect on
        ' the value.
        rule.Components.Add(New PlanStartedBeforeComponent(New TimeSpan(06, 00, 0)))

        rules.Add(rule)


        rule = New PlanValidationRule With {.Description = "Die Arbeitszeit beginnt vor 08:00 Uhr", .Id = Guid.NewGuid(), .Name = "Arbeitsbeginn", .Priority = 8, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(13, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(14, ComponentOperators.LessThanOrEqual))
        rule.Components.Add(New PlanStartedBeforeComponent(New TimeSpan(08, 00, 0)))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Die Arbeitszeit endet nach 20:00 Uhr", .Id = Guid.NewGuid(), .Name = "Arbeitsende", .Priority = 9, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(15, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(17, ComponentOperators.LessThanOrEqual))
        ' The end-time rules mirror the start-time rules: 20:00 for the 15 to 17 band and 18:00
        ' for the 13 to 14 band.
        rule.Components.Add(New PlanEndedAfterComponent(New TimeSpan(20, 00, 0)))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Die Arbeitszeit endet nach 18:00 Uhr", .Id = Guid.NewGuid(), .Name = "Arbeitsende", .Priority = 10, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(13, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(14, ComponentOperators.LessThanOrEqual))
        rule.Components.Add(New PlanEndedAfterComponent(New TimeSpan(18, 00, 0)))

        rules.Add(rule)


        ' This rule and the next share priority 11 and differ only in using the previous or the
        ' next plan. Code that treats Priority as unique will see a tie here and again at 15.
        rule = New PlanValidationRule With {.Description = "Ruhezeit zum vorigen Einsatz unterschreitet 10 Stunden", .Id = Guid.NewGuid(), .Name = "Ruhezeit 10 Stunden", .Priority = 11, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(18, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New DistanceToPreviousPlanComponent(10, ComponentOperators.LessThan))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Ruhezeit zum nächsten Einsatz unterschreitet 10 Stunden", .Id = Guid.NewGuid(), .Name = "Ruhezeit 10 Stunden", .Priority = 11, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(18, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New DistanceToNextPlanComponent(10, ComponentOperators.LessThan))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Wöchentliche Arbeitszeit überschreitet 60 Stunden", .Id = Guid.NewGuid(), .Name = "Wöchentliche Arbeitszeit > 60 Stunden", .Priority = 12, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(18, ComponentOperators.GreaterThanOrEquals))
        ' Weekly limits are split by age band: 60 for age 18 and up here, then 40 for 15 to under
        ' 18, and 10 for 13 to 14.
        rule.Components.Add(New WeeklyHoursComponent(60, ComponentOperators.GreaterThan))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Wöchentliche Arbeitszeit überschreitet 40 Stunden", .Id = Guid.NewGuid(), .Name = "Wöchentliche Arbeitszeit > 40 Stunden", .Priority = 13, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(15, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(18, ComponentOperators.LessThan))
        rule.Components.Add(New WeeklyHoursComponent(40, ComponentOperators.GreaterThan))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Wöchentliche Arbeitszeit überschreitet 10 Stunden", .Id = Guid.NewGuid(), .Name = "Wöchentliche Arbeitszeit > 10 Stunden", .Priority = 14, .Type = ValidationRuleTypes.Violation}

        rule.Components.Add(New AgeComponent(13, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New AgeComponent(14, ComponentOperators.LessThanOrEqual))
        rule.Components.Add(New WeeklyHoursComponent(10, ComponentOperators.GreaterThan))

        rules.Add(rule)


        ' Warnings start here. This pair repeats the priority 11 rest-gap pair with 11 instead of
        ' 10 and type Warning.
        rule = New PlanValidationRule With {.Description = "Ruhezeit zum vorigen Einsatz unterschreitet 11 Stunden", .Id = Guid.NewGuid(), .Name = "Ruhezeit 11 Stunden", .Priority = 15, .Type = ValidationRuleTypes.Warning}

        rule.Components.Add(New AgeComponent(18, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New DistanceToPreviousPlanComponent(11, ComponentOperators.LessThan))

        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Ruhezeit zum nächsten Einsatz unterschreitet 11 Stunden", .Id = Guid.NewGuid(), .Name = "Ruhezeit 11 Stunden", .Priority = 15, .Type = ValidationRuleTypes.Warning}

        rule.Components.Add(New AgeComponent(18, ComponentOperators.GreaterThanOrEquals))
        rule.Components.Add(New DistanceToNextPlanComponent(11, ComponentOperators.LessThan))


        rules.Add(rule)

        rule = New PlanValidationRule With {.Description = "Tägliche Arbeitszeit überschreitet 8 Stunden", .Id = Guid.NewGuid(), .Name = "Tägliche Arbeitszeit", .Priority = 16, .Type = ValidationRuleTypes.Warning}

        rule.Components.Add(New AgeComponent(15, ComponentOperators.GreaterThanOrEquals))
        ' Has only a lower age bound of 15, so its band overlaps both the 15 to under 18 band of
        ' the 8.5-hour rule and the 18-and-up band of the 10-hour rule.
        rule.Components.Add(New DailyHoursComponent(8, ComponentOperators.GreaterThan, True))

        rules.Add(rule)


        rule = New PlanValidationRule With {.Description = "Wöchentliche Arbeitszeit überschreitet 48 Stunden", .Id = Guid.NewGuid(), .Name = "Wöchentliche Arbeitszeit", .Priority = 17, .Type = ValidationRuleTypes.Warning}

        rule.Components.Add(New AgeComponent(18, ComponentOperators.GreaterThanOrEquals))
        ' Same age bound as the 60-hour Violation rule, with a lower threshold of 48 and type
        ' Warning.
        rule.Components.Add(New WeeklyHoursComponent(48, ComponentOperators.GreaterThan))

        rules.Add(rule)

        ' Returns all nineteen rules built above.
        Return rules

    End Function

End Class
End Namespace
