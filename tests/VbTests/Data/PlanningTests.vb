Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DataTests
    ''' <summary>Plans and the infoboard on MariaDB.</summary>
    Public Class PlanningTests
        <Fact>
        Public Sub PlanIsSavedAndLoadedWithItsWorkplaceAndRemoved()
            Dim business As New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .Bezeichnung = "Hafenbistro", .Tageswechsel = New TimeSpan(4, 0, 0)}
            Dim department As New FST_Abteilungen With {.AbteilungUID = Guid.NewGuid(), .Bezeichnung = "Küche"}
            Dim costCenter As New FST_Kostenstellen With {.KostenstelleUID = Guid.NewGuid(), .Bezeichnung = "K1"}
            Dim workplace As New FST_Arbeitsplätze With {.ArbeitsplatzUID = Guid.NewGuid(), .Bezeichnung = "Herd", .BetriebUID = business.BetriebUID, .AbteilungUID = department.AbteilungUID, .KostenstelleUID = costCenter.KostenstelleUID}
            Dim activity As New FST_Tätigkeiten With {.TätigkeitUID = Guid.NewGuid(), .Bezeichnung = "Kochen"}
            Store(business, department, costCenter, workplace, activity)
            Dim employment = Guid.NewGuid()
            Dim plan As New Models.Plans.Plan With {.PlanId = Guid.NewGuid(), .EmploymentId = employment, .Day = #2031-03-04#, .WorkplaceId = workplace.ArbeitsplatzUID, .ActivityId = activity.TätigkeitUID,
                                                    .From = #2031-03-04 08:00#, .Until = #2031-03-04 16:00#, .Hours = 8, .State = HumanResourcesEnums.PlanStatus.Veröffentlicht}
            Try
                Dim plans As New Repositories.Plans.PlansRepository(Contexts.ContextFactory)
                plans.Add(plan)
                Save(AddressOf plans.SaveChanges)
                plans.ClearChanges()

                Dim loaded = New Repositories.Plans.PlansRepository(Contexts.ContextFactory).GetPlans({employment}, #2031-03-01#, #2031-03-31#).Single()
                Assert.Equal(plan.PlanId, loaded.PlanId)
                Assert.Equal(#2031-03-04 16:00#, loaded.Until.Value)
                Assert.Equal(HumanResourcesEnums.PlanStatus.Veröffentlicht, loaded.State)
                Assert.Equal("Hafenbistro", loaded.BusinessName)
                Assert.Equal("Küche", loaded.DepartmentName)
                Assert.Equal("Kochen", loaded.ActivityName)
                Assert.Equal(New TimeSpan(4, 0, 0), loaded.BusinessDayChange)

                plans.Delete(loaded)
                Save(AddressOf plans.SaveChanges)
                Assert.Empty(New Repositories.Plans.PlansRepository(Contexts.ContextFactory).GetPlans({employment}, #2031-03-01#, #2031-03-31#))
            Finally
                RemoveRows(Function(c) c.PläneSet, Function(x) x.BeschäftigungUID = employment)
                RemoveRows(Function(c) c.FST_ArbeitsplätzeSet, Function(x) x.ArbeitsplatzUID = workplace.ArbeitsplatzUID)
                RemoveRows(Function(c) c.FST_TätigkeitenSet, Function(x) x.TätigkeitUID = activity.TätigkeitUID)
                RemoveRows(Function(c) c.FST_KostenstellenSet, Function(x) x.KostenstelleUID = costCenter.KostenstelleUID)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department.AbteilungUID)
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business.BetriebUID)
            End Try
        End Sub

        <Fact>
        Public Sub InfoItemIsShownToItsBusinessOnItsWeekdaysWithItsFrames()
            Dim business = Guid.NewGuid(), department = Guid.NewGuid()
            Dim item As New InfoItems With {.InfoItemUID = Guid.NewGuid(), .AnzeigeStart = #2031-03-01#, .AnzeigeEnde = #2031-03-31#, .AnzeigeMontag = True, .Hot = 1}
            Store(item,
                  New InfoItemSichtbarkeiten With {.InfoItemSichtbarkeitUID = Guid.NewGuid(), .InfoItemUID = item.InfoItemUID, .BetriebUID = business, .AbteilungUID = department},
                  New InfoItemFrames With {.InfoItemFrameUID = Guid.NewGuid(), .InfoItemUID = item.InfoItemUID, .Titel = "Betriebsfeier", .SortId = 1})
            Try
                Dim items As New Repositories.Infoboard.InfoItemsRepository(Contexts.ContextFactory)
                ' 2031-03-03 is a Monday, the 4th a Tuesday; April is past the item's end.
                Dim shown = items.GetInfoItems({business}, {department}, #2031-03-03#).Single()
                Assert.True(shown.IsHot)
                Assert.Equal("Betriebsfeier", shown.Frames.Single().Title)
                Assert.Empty(items.GetInfoItems({business}, {department}, #2031-03-04#))
                Assert.Empty(items.GetInfoItems({business}, {department}, #2031-04-07#))
                Assert.Empty(items.GetInfoItems({Guid.NewGuid()}, {department}, #2031-03-03#))
            Finally
                RemoveRows(Function(c) c.InfoItemFramesSet, Function(x) x.InfoItemUID = item.InfoItemUID)
                RemoveRows(Function(c) c.InfoItemSichtbarkeitenSet, Function(x) x.InfoItemUID = item.InfoItemUID)
                RemoveRows(Function(c) c.InfoItemsSet, Function(x) x.InfoItemUID = item.InfoItemUID)
            End Try
        End Sub
    End Class
End Namespace
