Imports Lorvator.DataModels.HumanResources
Imports Models.Stamping
Imports Repositories.Stamping
Imports Xunit

Namespace DataTests
    ''' <summary>Stamping at the time clock through 012's stamping repository on MariaDB.</summary>
    Public Class StampingTests
        ''' <summary>
        ''' One stamping cycle of work start, break start, break end and work end; after each step
        ''' the possible actions are read again, and at the end the database holds a closed work
        ''' time with its note and one closed break under it.
        ''' </summary>
        <Fact>
        Public Sub WorkAndBreakAreStampedAndTheNextActionsFollow()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid(), workplaceId = Guid.NewGuid(), activityId = Guid.NewGuid()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Tom", .Name = "Uhr", .Rufname = "Tom", .Kürzel = "TU"}
            ' The home business, department, workplace and activity point at the rows stored
            ' below, which supply the names shown at the clock.
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Von = #2030-01-01#,
                .StammbetriebUID = businessId, .StammabteilungUID = departmentId, .StammarbeitsplatzUID = workplaceId, .StammtätigkeitUID = activityId}
            Store(employee, employment,
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Bahnhof", .Kürzel = "BH"},
                  New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Küche", .Kürzel = "KÜ"},
                  New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = businessId, .AbteilungUID = departmentId, .Bezeichnung = "Herd", .Kürzel = "HE"},
                  New FST_Tätigkeiten With {.TätigkeitUID = activityId, .Bezeichnung = "Kochen", .Kürzel = "KO"})
            Dim stamping As New StampingRepository(Contexts.ContextFactory)
            ' Each call reads the stamping state again for the employment at the current time, so
            ' each assertion sees the effect of the previous action.
            Dim current = Function() stamping.GetStampingInformation(employment.BeschäftigungUID, Date.Now, 4, {businessId}, {departmentId}, workplaceId, activityId)
            ' Every action carries the same note; only BreakStart sets ParentTimeUID to the work
            ' time, which links the break to it.
            Dim perform = Sub(action As StampingActions, data As StampData)
                              stamping.PerformStampingAction(New StampingInformation With {.Action = action, .EmploymentUID = data.EmploymentUID, .WorkplaceUID = data.WorkplaceUID,
                                  .ActivityUID = data.Activity.ActivityUID, .TimeUID = data.TimeUID, .ParentTimeUID = If(action = StampingActions.BreakStart, data.TimeUID, Nothing), .Note = "Frühdienst"})
                          End Sub

            Dim idle = current()
            Assert.Equal({"Herd", "Kochen", "Tom"}, {idle.WorkplaceName, idle.Activity.Name, idle.Nickname})
            ' With nothing stamped, WorkStart is the only possible action.
            Assert.Equal({StampingActions.WorkStart}, idle.PossibleActions)
            perform(StampingActions.WorkStart, idle)
            Dim working = current()
            Assert.True(working.WorkStartedAt.HasValue)
            ' While working, the clock offers a break or the end of work.
            Assert.Equal({StampingActions.BreakStart, StampingActions.WorkEnd}, working.PossibleActions)
            perform(StampingActions.BreakStart, working)
            ' During a break, ending it is the only action.
            Assert.Equal({StampingActions.BreakEnd}, current().PossibleActions)
            ' BreakEnd and WorkEnd reuse the snapshot taken while working, so they carry the work
            ' time's TimeUID.
            perform(StampingActions.BreakEnd, working)
            ' After the break ends, no break start is reported.
            Assert.Null(current().BreakStartedAt)
            perform(StampingActions.WorkEnd, working)
            ' After WorkEnd the cycle starts over.
            Assert.Equal({StampingActions.WorkStart}, current().PossibleActions)

            ' A fresh context reads the stored rows directly.
            Using context = Contexts.ContextFactory.Invoke()
                Dim time = context.ADR_ZeitenSet.Single(Function(x) x.ZeitUID = working.TimeUID.Value)
                Assert.False(time.Offen)
                Assert.Equal("Frühdienst", time.Notiz)
                ' Exactly one closed break row hangs under the work time through ParentUID.
                Assert.Equal(1, context.ADR_ZeitenSet.Count(Function(x) x.ParentUID = time.ZeitUID AndAlso x.Pause AndAlso Not x.Offen))
            End Using
        End Sub
        ''' <summary>
        ''' Without a home workplace in the given business, the clock picks the workplace of the
        ''' availability that covers today's weekday.
        ''' </summary>
        <Fact>
        Public Sub OutsideItsHomeBusinessAnEmploymentStampsAtTodaysAvailability()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid(), workplaceId = Guid.NewGuid()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Max", .Name = "Aus", .Rufname = "Max", .Kürzel = "MA"}
            ' The home business is a fresh GUID, unrelated to the business passed to the clock.
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Von = #2030-01-01#, .StammbetriebUID = Guid.NewGuid()}
            ' Only today's weekday flag is True, so this availability holds only on the day the
            ' test runs.
            Dim today = Date.Today.DayOfWeek
            Store(employee, employment,
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Filiale", .Kürzel = "FI"},
                  New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Verkauf", .Kürzel = "VK"},
                  New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = businessId, .AbteilungUID = departmentId, .Bezeichnung = "Kasse 2", .Kürzel = "K2"},
                  New ADR_Einsetzbarkeiten With {.EinsetzbarkeitUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .BetriebUID = businessId, .AbteilungUID = departmentId,
                      .ArbeitsplatzUID = workplaceId, .Mo = today = DayOfWeek.Monday, .Di = today = DayOfWeek.Tuesday, .Mi = today = DayOfWeek.Wednesday, .Do = today = DayOfWeek.Thursday,
                      .Fr = today = DayOfWeek.Friday, .Sa = today = DayOfWeek.Saturday, .So = today = DayOfWeek.Sunday})
            Dim storeId = Guid.NewGuid()
            ' A second availability for another workplace has no weekday set and priority -1, and
            ' must not be chosen.
            Store(New FST_Arbeitsplätze With {.ArbeitsplatzUID = storeId, .BetriebUID = businessId, .AbteilungUID = departmentId, .Bezeichnung = "Lager", .Kürzel = "LA"},
                  New ADR_Einsetzbarkeiten With {.EinsetzbarkeitUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .BetriebUID = businessId, .AbteilungUID = departmentId,
                      .ArbeitsplatzUID = storeId, .Priorität = -1})

            Dim stamping As New StampingRepository(Contexts.ContextFactory)
            ' Workplace and activity are passed as Guid.Empty, so the repository chooses the
            ' workplace itself.
            Assert.Equal("Kasse 2", stamping.GetStampingInformation(employment.BeschäftigungUID, Date.Now, 4, {businessId}, {departmentId}, Guid.Empty, Guid.Empty).WorkplaceName)
        End Sub
    End Class
End Namespace
