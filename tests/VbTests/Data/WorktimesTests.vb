Imports Lorvator.DataModels.HumanResources
Imports Models.Worktimes
Imports Repositories.Worktimes
Imports Xunit

Namespace DataTests
    ''' <summary>Worktimes on MariaDB.</summary>
    Public Class WorktimesTests
        <Fact>
        Public Sub PerformancesOfAWorktimeCarryTheirTypeAndKeepTheirEdit()
            Dim type As New Typen With {.TypUID = Guid.NewGuid(), .Bezeichnung = "Reinigung", .Kürzel = "RE", .Typ = 49}
            ' The type row is stored first because the loaded performance shows its name, and the
            ' Finally block removes it.
            Store(type)
            Dim timeId = Guid.NewGuid()
            Dim performances As New PerformancesRepository(Contexts.ContextFactory)
            ' The performance is keyed only by a new time id, so GetWorktimeEfforts can find
            ' nothing but this row.
            performances.Add(New WorktimePerformance With {.Id = Guid.NewGuid(), .TimeId = timeId, .TypeId = type.TypUID, .Amount = 3, .Factor = 1.5F, .Note = "Saal"})
            Save(AddressOf performances.SaveChanges)
            Try
                Dim again As New PerformancesRepository(Contexts.ContextFactory)
                Dim loaded = again.GetWorktimeEfforts(timeId).Single()
                Assert.Equal("Reinigung", loaded.TypeName)
                ' Factor is compared as a Single, matching the 1.5F it was stored with.
                Assert.Equal(1.5F, loaded.Factor)
                loaded.Amount = 4
                ' Amount is edited on the loaded object, marked and saved, and a new repository
                ' then reads 4.
                again.MarkAsChanged(loaded)
                Save(AddressOf again.SaveChanges)
                Assert.Equal(4.0F, New PerformancesRepository(Contexts.ContextFactory).GetWorktimeEfforts(timeId).Single().Amount)

                ' ClearChanges runs on the same repository before Delete, and the delete still
                ' takes effect: a new repository finds no performance.
                again.ClearChanges()
                again.Delete(loaded)
                Save(AddressOf again.SaveChanges)
                Assert.Empty(New PerformancesRepository(Contexts.ContextFactory).GetWorktimeEfforts(timeId))
            Finally
                RemoveRows(Function(c) c.TypenSet, Function(x) x.TypUID = type.TypUID)
            End Try
        End Sub
    End Class
End Namespace
