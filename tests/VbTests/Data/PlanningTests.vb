Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DataTests
    ''' <summary>Plans, the infoboard, time accounts and the presence list on MariaDB.</summary>
    Public Class PlanningTests
        ''' <summary>
        ''' Builds the business, department, cost center, workplace and activity rows that the plan
        ''' points to, so the loaded plan can carry their names and the business's day change. The
        ''' plan itself goes through the repository rather than through Store.
        ''' </summary>
        <Fact>
        Public Sub PlanIsSavedAndLoadedWithItsWorkplaceAndRemoved()
            ' The 4-hour Tageswechsel is what loaded.BusinessDayChange must return, so the loaded
            ' plan reaches the business through the workplace's BetriebUID.
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Hafenbistro", .Tageswechsel = New TimeSpan(4, 0, 0)}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Küche"}
            Dim costCenter As New FST_Kostenstellen With {.KostenstelleUID = Guid.NewGuid(), .Bezeichnung = "K1"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Herd", .BetriebUID = business.BetriebUID, .AbteilungUID = department.AbteilungUID, .KostenstelleUID = costCenter.KostenstelleUID}
            Dim activity As New FST_Tätigkeiten With {.TätigkeitUID = Guid.NewGuid(), .Bezeichnung = "Kochen"}
            Store(business, department, costCenter, workplace, activity)
            ' A fresh employment id keys both the query and the cleanup. No ADR_Beschäftigungen
            ' row is stored for it, so GetPlans gets only this id to match the plan by.
            Dim employment = Guid.NewGuid()
            Dim plan As New Models.Plans.Plan With {.PlanId = Guid.NewGuid(), .EmploymentId = employment, .Day = #2031-03-04#, .WorkplaceId = workplace.ArbeitsplatzUID, .ActivityId = activity.TätigkeitUID,
                                                    .From = #2031-03-04 08:00#, .Until = #2031-03-04 16:00#, .Hours = 8, .State = HumanResourcesEnums.PlanStatus.Veröffentlicht}
            Try
                Dim plans As New Repositories.Plans.PlansRepository(Contexts.ContextFactory)
                plans.Add(plan)
                ' Save is handed the repository's SaveChanges method itself rather than the result
                ' of a call.
                Save(AddressOf plans.SaveChanges)
                plans.ClearChanges()

                ' A new repository instance reads the plan back, so the asserted values come from
                ' the database and not from the first repository's object. March 1 to 31 contains
                ' the plan's day, March 4, and Single fails if the plan is missing or appears
                ' twice.
                Dim loaded = New Repositories.Plans.PlansRepository(Contexts.ContextFactory).GetPlans({employment}, #2031-03-01#, #2031-03-31#).Single()
                Assert.Equal(plan.PlanId, loaded.PlanId)
                ' Until is nullable, so .Value reads the stored end time, 16:00 on the plan's day.
                Assert.Equal(#2031-03-04 16:00#, loaded.Until.Value)
                Assert.Equal(HumanResourcesEnums.PlanStatus.Veröffentlicht, loaded.State)
                Assert.Equal("Hafenbistro", loaded.BusinessName)
                Assert.Equal("Küche", loaded.DepartmentName)
                Assert.Equal("Kochen", loaded.ActivityName)
                Assert.Equal(New TimeSpan(4, 0, 0), loaded.BusinessDayChange)

                ' The loaded plan is deleted through the first repository, which had ClearChanges
                ' called after the first save.
                plans.Delete(loaded)
                Save(AddressOf plans.SaveChanges)
                ' Another new repository confirms that the deletion reached the database.
                Assert.Empty(New Repositories.Plans.PlansRepository(Contexts.ContextFactory).GetPlans({employment}, #2031-03-01#, #2031-03-31#))
            Finally
                ' The Finally block removes the rows whether or not an assert failed. Plans go
                ' first and the business last, so each row is removed before any row its ids point
                ' to.
                RemoveRows(Function(c) c.PläneSet, Function(x) x.BeschäftigungUID = employment)
                RemoveRows(Function(c) c.FST_ArbeitsplätzeSet, Function(x) x.ArbeitsplatzUID = workplace.ArbeitsplatzUID)
                RemoveRows(Function(c) c.FST_TätigkeitenSet, Function(x) x.TätigkeitUID = activity.TätigkeitUID)
                RemoveRows(Function(c) c.FST_KostenstellenSet, Function(x) x.KostenstelleUID = costCenter.KostenstelleUID)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Sub

        ''' <summary>
        ''' Stores an info item with one visibility row for one business and department pair and one
        ''' frame. The queries then change the day or the business to check each filter.
        ''' </summary>
        <Fact>
        Public Sub InfoItemIsShownToItsBusinessOnItsWeekdaysWithItsFrames()
            ' Business and department are bare ids with no FST rows behind them, so only the ids
            ' in InfoItemSichtbarkeiten decide visibility.
            Dim business = Guid.NewGuid(), department = Guid.NewGuid()
            ' Hot = 1 is what the test expects to surface as shown.IsHot being True. Of the
            ' weekday flags, only AnzeigeMontag is set; the others keep their defaults.
            Dim item As New InfoItems With {.InfoItemUID = Guid.NewGuid(), .AnzeigeStart = #2031-03-01#, .AnzeigeEnde = #2031-03-31#, .AnzeigeMontag = True, .Hot = 1}
            Store(item,
                  New InfoItemSichtbarkeiten With {.InfoItemSichtbarkeitUID = Guid.NewGuid(), .InfoItemUID = item.InfoItemUID, .BetriebUID = business, .AbteilungUID = department},
                  New InfoItemFrames With {.InfoItemFrameUID = Guid.NewGuid(), .InfoItemUID = item.InfoItemUID, .Titel = "Betriebsfeier", .SortId = 1})
            Try
                Dim items As New Repositories.Infoboard.InfoItemsRepository(Contexts.ContextFactory)
                ' 2031-03-03 is a Monday, the 4th a Tuesday; April is past the item's end.
                Dim shown = items.GetInfoItems({business}, {department}, #2031-03-03#).Single()
                ' Single on the Monday query also checks that the item is returned once and not
                ' once per frame or visibility row.
                Assert.True(shown.IsHot)
                Assert.Equal("Betriebsfeier", shown.Frames.Single().Title)
                ' Tuesday the 4th falls inside the display range but is not a display day, so
                ' nothing is returned.
                Assert.Empty(items.GetInfoItems({business}, {department}, #2031-03-04#))
                Assert.Empty(items.GetInfoItems({business}, {department}, #2031-04-07#))
                ' A Monday with the right department but an unknown business returns nothing, so
                ' the business id in the visibility row has to match too.
                Assert.Empty(items.GetInfoItems({Guid.NewGuid()}, {department}, #2031-03-03#))
            Finally
                ' The frame and the visibility row are removed before the item they reference.
                RemoveRows(Function(c) c.InfoItemFramesSet, Function(x) x.InfoItemUID = item.InfoItemUID)
                RemoveRows(Function(c) c.InfoItemSichtbarkeitenSet, Function(x) x.InfoItemUID = item.InfoItemUID)
                RemoveRows(Function(c) c.InfoItemsSet, Function(x) x.InfoItemUID = item.InfoItemUID)
            End Try
        End Sub

        ''' <summary>
        ''' Stores one employment whose time account starts on January 1, together with times before
        ''' and inside March, one absence and two required-time days. It then reads the balance for
        ''' March.
        ''' </summary>
        <Fact>
        Public Sub BalanceCountsApprovedWorkAndAbsencesAgainstTheRequiredTimeOfTheAccount()
            ' Because ZeitkontoVon is January 1, the approved February time falls inside the
            ' account and feeds StundenStart.
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(), .ZeitkontoVon = #2031-01-01#}
            Dim id = employment.BeschäftigungUID
            Store(employment,
                  New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = id, .Buchungsdatum = #2031-02-03#, .GerundetStd = 5, .Status = HumanResourcesEnums.ZeitenStatusEinsatz.Genehmigt},
                  New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = id, .Buchungsdatum = #2031-03-03#, .GerundetStd = 8.5, .Pausendauer = 0.5, .Status = HumanResourcesEnums.ZeitenStatusEinsatz.Genehmigt},
                  New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = id, .Buchungsdatum = #2031-03-05#, .GerundetStd = 9, .Status = HumanResourcesEnums.ZeitenStatusEinsatz.Erfasst},
                  New ADR_Fehlzeiten With {.FehlzeitUID = Guid.NewGuid(), .BeschäftigungUID = id, .StartDatum = #2031-03-04#, .EndeDatum = #2031-03-04#, .Status = HumanResourcesEnums.FehlzeitenStatus.Genehmigt},
                  New ADR_Sollzeiten With {.BeschäftigungUID = id, .Datum = #2031-03-03#, .SollStunden = 6, .SollTage = 1},
                  New ADR_Sollzeiten With {.BeschäftigungUID = id, .Datum = #2031-03-04#, .SollStunden = 6, .SollTage = 1, .FehlVorgabeStunden = 6, .FehlVorgabeTage = 1})
            Try
                ' The result is indexed by the employment id that was passed in.
                Dim saldo = New Repositories.TimeAccounts.TimeAccountsRepository(Contexts.ContextFactory).GetBalanceSaldo({id}, #2031-03-01#, #2031-03-31#)(id)
                ' Before March: 5 worked hours. In March: 8 worked + 6 absent - 12 required; the
                ' time still in state Erfasst does not count.
                Assert.Equal(5.0, saldo.StundenStart)
                ' The 8 March hours are the 8.5 rounded hours less the 0.5 break on March 3. The
                ' time on March 5 adds nothing, because it is not approved.
                Assert.Equal(2.0, saldo.StundenDelta)
                ' The expected 0 days fits the worked day of March 3 and the absent day of March 4
                ' (FehlVorgabeTage 1) together covering the two SollTage of 1.
                Assert.Equal(0.0, saldo.TageDelta)
            Finally
                ' The time, absence and required-time rows go before the employment they
                ' reference.
                RemoveRows(Function(c) c.ADR_SollzeitenSet, Function(x) x.BeschäftigungUID = id)
                RemoveRows(Function(c) c.ADR_FehlzeitenSet, Function(x) x.BeschäftigungUID = id)
                RemoveRows(Function(c) c.ADR_ZeitenSet, Function(x) x.BeschäftigungUID = id)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = id)
            End Try
        End Sub

        ''' <summary>
        ''' Stores an employee stamped in at 08:00 on June 2 with a break open since 12:00, a plan
        ''' for the same day from 18:00, and two messages. It then expects one stamped entry and one
        ''' plan-only entry in the presence list.
        ''' </summary>
        <Fact>
        Public Sub PresenceListShowsAStampedInTimeWithItsOpenBreakAndThePlanNotYetBegun()
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Seeterrasse"}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Service"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Bar", .BetriebUID = business.BetriebUID, .AbteilungUID = department.AbteilungUID}
            Dim stampModel As New FST_Stempelmodelle With {.StempelmodellUID = Guid.NewGuid(), .Bezeichnung = "Standard"}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = Guid.NewGuid(), .StempelmodellUID = stampModel.StempelmodellUID}
            ' Rufname is the value that the presence entry returns as Nickname.
            Dim employee As New ADR With {.MitarbeiterUID = employment.MitarbeiterUID, .Name = "Ried", .Vorname = "Jana", .Rufname = "Jana R."}
            ' Kommt and Offen mark this time as an open stamp-in. The break below is linked to it
            ' by ParentUID and is still open itself, and from this pair the test expects InBreak.
            Dim time As New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .Buchungsdatum = #2031-06-02#, .ArbeitsplatzUID = workplace.ArbeitsplatzUID,
                                             .ErfasstVon = #2031-06-02 08:00#, .Kommt = True, .Offen = True}
            Dim openBreak As New ADR_Zeiten With {.ZeitUID = Guid.NewGuid(), .ParentUID = time.ZeitUID, .BeschäftigungUID = employment.BeschäftigungUID, .Buchungsdatum = #2031-06-02#,
                                                  .ErfasstVon = #2031-06-02 12:00#, .Pause = True, .Offen = True}
            ' The plan starts at 18:00 on the same day. The test expects it as a separate entry
            ' with no TimeUID, in state Expected.
            Dim plan As New Pläne With {.PlanUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .Buchungsdatum = #2031-06-02#, .ArbeitsplatzUID = workplace.ArbeitsplatzUID, .Von = #2031-06-02 18:00#}
            ' Two messages to be shown twice each; only the first has been read once.
            Dim read As New Nachrichten With {.NachrichtUID = Guid.NewGuid(), .Typ = 1, .Aktiv = True, .Start = #2031-06-01#}
            ' Each message reaches the employment through its own Nachrichtenempfänger row, and
            ' only the first message gets a read mark.
            Dim unread As New Nachrichten With {.NachrichtUID = Guid.NewGuid(), .Typ = 1, .Aktiv = True, .Start = #2031-06-01#}
            Store(business, department, workplace, stampModel, employment, employee, time, openBreak, plan, read, unread,
                  New Nachrichtenempfänger With {.NachrichtenempfängerUID = Guid.NewGuid(), .NachrichtUID = read.NachrichtUID, .EmpfängerBeschäftigungUID = employment.BeschäftigungUID, .AnzeigeAnzahl = 2},
                  New Nachrichtenempfänger With {.NachrichtenempfängerUID = Guid.NewGuid(), .NachrichtUID = unread.NachrichtUID, .EmpfängerBeschäftigungUID = employment.BeschäftigungUID, .AnzeigeAnzahl = 2},
                  New NachrichtenLesevermerke With {.LesevermerkUID = Guid.NewGuid(), .NachrichtUID = read.NachrichtUID, .BeschäftigungUID = employment.BeschäftigungUID, .GelesenAm = #2031-06-01 09:00#})
            Try
                ' ToList runs the query once, so both Single calls below look at the same entries.
                Dim entries = New Repositories.Employees.PresenceListRepository(Contexts.ContextFactory).GetPresenceList(#2031-06-02#, {business.BetriebUID}, {department.AbteilungUID}, False).ToList()
                ' The stamped entry is told apart from the plan entry by its TimeUID.
                Dim stamped = entries.Single(Function(e) e.TimeUID.HasValue)
                Assert.Equal(Models.Employees.PresenceStates.InBreak, stamped.PresenceState)
                Assert.Equal(#2031-06-02 12:00#, stamped.FirstBreakAt.Value)
                Assert.Equal("Seeterrasse", stamped.BusinessName)
                Assert.Equal("Jana R.", stamped.Nickname)
                ' Messages counts the two messages addressed to the employment, and MessagesRead
                ' counts the one with a read mark.
                Assert.Equal({2, 1}, {stamped.Messages, stamped.MessagesRead})
                Assert.Equal(Models.Employees.PresenceStates.Expected, entries.Single(Function(e) Not e.TimeUID.HasValue).PresenceState)
            Finally
                ' Times and plans go first, then read marks and recipients before their messages.
                ' The employee, employment, stamp model, workplace, department and business
                ' follow.
                RemoveRows(Function(c) c.ADR_ZeitenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.PläneSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.NachrichtenLesevermerkeSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.NachrichtenempfängerSet, Function(x) x.EmpfängerBeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.NachrichtenSet, Function(x) x.NachrichtUID = read.NachrichtUID OrElse x.NachrichtUID = unread.NachrichtUID)
                RemoveRows(Function(c) c.ADRSet, Function(x) x.MitarbeiterUID = employee.MitarbeiterUID)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) x.BeschäftigungUID = employment.BeschäftigungUID)
                RemoveRows(Function(c) c.FST_StempelmodelleSet, Function(x) x.StempelmodellUID = stampModel.StempelmodellUID)
                RemoveRows(Function(c) c.FST_ArbeitsplätzeSet, Function(x) x.ArbeitsplatzUID = workplace.ArbeitsplatzUID)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Sub
    End Class
End Namespace
