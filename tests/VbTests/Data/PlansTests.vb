Imports Lorvator.DataModels.HumanResources
Imports Repositories.Plans
Imports Xunit

Namespace DataTests
    ''' <summary>Plans on MariaDB.</summary>
    Public Class PlansTests
        ''' <summary>
        ''' Four shifts are assigned differently. Early goes to this business and department,
        ''' everywhere to Guid.Empty for both, cancelled to this business but with Storno set, and
        ''' elsewhere to another business with this department. Only early and everywhere are
        ''' expected back.
        ''' </summary>
        <Fact>
        Public Sub CurrentShiftsAreThoseOfTheBusinessOrOfAllBusinesses()
            Dim business = Guid.NewGuid(), department = Guid.NewGuid()
            Dim early As New FST_Schichten With {.SchichtUID = Guid.NewGuid(), .SchichtId = 1, .Bezeichnung = "Früh", .Kürzel = "F", .Von = New TimeSpan(6, 0, 0), .Bis = New TimeSpan(14, 0, 0)}
            Dim everywhere As New FST_Schichten With {.SchichtUID = Guid.NewGuid(), .SchichtId = 2, .Bezeichnung = "Spät", .Kürzel = "S"}
            Dim cancelled As New FST_Schichten With {.SchichtUID = Guid.NewGuid(), .SchichtId = 3, .Bezeichnung = "Alt", .Kürzel = "A", .Storno = True}
            Dim elsewhere As New FST_Schichten With {.SchichtUID = Guid.NewGuid(), .SchichtId = 4, .Bezeichnung = "Nacht", .Kürzel = "N"}
            Dim shifts = {early, everywhere, cancelled, elsewhere}
            Store(early, everywhere, cancelled, elsewhere,
                  New FST_SchichtenZuordnungen With {.SchichtUID = early.SchichtUID, .BetriebUID = business, .AbteilungUID = department},
                  New FST_SchichtenZuordnungen With {.SchichtUID = everywhere.SchichtUID, .BetriebUID = Guid.Empty, .AbteilungUID = Guid.Empty},
                  New FST_SchichtenZuordnungen With {.SchichtUID = cancelled.SchichtUID, .BetriebUID = business, .AbteilungUID = Guid.Empty},
                  New FST_SchichtenZuordnungen With {.SchichtUID = elsewhere.SchichtUID, .BetriebUID = Guid.NewGuid(), .AbteilungUID = department})
            Try
                Dim ids = shifts.Select(Function(s) s.SchichtUID).ToList()
                ' The result is narrowed to this test's shift ids, because other current shifts
                ' may already be in the database.
                Dim current = New ShiftsRepository(Contexts.ContextFactory).GetCurrentShifts({business}, {department}).Where(Function(s) ids.Contains(s.Id))
                Assert.Equal({"Früh", "Spät"}, current.Select(Function(s) s.Name).OrderBy(Function(x) x))
                ' GetShift reads a single shift by its id, and Until carries the stored Bis of
                ' 14:00.
                Assert.Equal(New TimeSpan(14, 0, 0), New ShiftsRepository(Contexts.ContextFactory).GetShift(early.SchichtUID).Until)
            Finally
                ' The ids are rebuilt here because a variable declared inside Try is out of scope
                ' in Finally.
                Dim ids = shifts.Select(Function(s) s.SchichtUID).ToList()
                ' The assignments are removed before the shifts they reference.
                RemoveRows(Function(c) c.FST_SchichtenZuordnungenSet, Function(x) ids.Contains(x.SchichtUID))
                RemoveRows(Function(c) c.FST_SchichtenSet, Function(x) ids.Contains(x.SchichtUID))
            End Try
        End Sub
    End Class
End Namespace
