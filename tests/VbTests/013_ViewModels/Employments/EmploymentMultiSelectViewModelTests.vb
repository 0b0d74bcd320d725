Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Employments.Multiselect
Imports Xunit
Imports VbTests.DataTests.MariaDb

Namespace ViewModelsEmployments
    ''' <summary>The employment multiselect on MariaDB.</summary>
    Public Class EmploymentMultiSelectViewModelTests
        <Fact>
        Public Sub ListsTheGivenBusinessAndDepartment_AndForeignEmploymentsOnlyWhenShown()
            ' Fresh ids keep these rows apart from whatever else the database holds.
            Dim business = Guid.NewGuid(), department = Guid.NewGuid(), otherBusiness = Guid.NewGuid()
            Dim rows As New List(Of Object) From {
                New FST_Betriebe With {.BetriebUID = business, .Bezeichnung = "Hof"},
                New FST_Betriebe With {.BetriebUID = otherBusiness, .Bezeichnung = "Markt"},
                New FST_Abteilungen With {.AbteilungUID = department, .Bezeichnung = "Küche"}}
            Dim employments As New List(Of Guid)
            ' Sommer and Herbst belong to the given business, and Winter to the other one. All
            ' three share the department.
            For Each employee In {("Sommer", business), ("Winter", otherBusiness), ("Herbst", business)}
                Dim person As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = employee.Item1, .Vorname = "Jana", .Kürzel = employee.Item1.Substring(0, 2)}
                Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = person.MitarbeiterUID,
                    .StammbetriebUID = employee.Item2, .StammabteilungUID = department}
                rows.AddRange({person, employment})
                ' The index order is 0 Sommer, 1 Winter, 2 Herbst.
                employments.Add(employment.BeschäftigungUID)
            Next
            Store(rows.ToArray())
            Try
                ' Herbst's employment is passed in the third list. It stays out of both loads
                ' below, even though it matches the business and department.
                Dim viewModel As New EmploymentMultiSelectViewModel(Contexts.ContextFactory, {business}, {department}, {employments(2)}, True, Modes.MultiSelect, Guid.Empty, exceptionHandler:=New Rethrowing())
                viewModel.DisplayForeign = False
                viewModel.LoadDataAsync().Wait()
                ' Results are narrowed to this test's employments because the database may hold
                ' others. With foreign employments hidden, only Sommer remains, shown as "Name,
                ' Vorname".
                Assert.Equal({"Sommer, Jana"}, viewModel.Employments.Where(Function(e) employments.Contains(e.EmploymentUID)).Select(Function(e) e.EmployeeName))
                ' The factory name comes from the home business's Bezeichnung.
                Assert.Equal("Hof", viewModel.Employments.Single(Function(e) e.EmploymentUID = employments(0)).FactoryName)

                viewModel.DisplayForeign = True
                viewModel.LoadDataAsync().Wait()
                ' With foreign employments shown, Winter from the other business joins Sommer.
                ' Herbst is still left out.
                Assert.Equal({employments(0), employments(1)}, viewModel.Employments.Where(Function(e) employments.Contains(e.EmploymentUID)).Select(Function(e) e.EmploymentUID))
            Finally
                ' Employments are removed before their people and the businesses and department
                ' they point to. People are matched by name because their UIDs were not kept.
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) employments.Contains(x.BeschäftigungUID))
                RemoveRows(Function(c) c.ADRSet, Function(x) x.Vorname = "Jana" AndAlso (x.Name = "Sommer" OrElse x.Name = "Winter" OrElse x.Name = "Herbst"))
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business OrElse x.BetriebUID = otherBusiness)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department)
            End Try
        End Sub

        <Fact>
        Public Async Function ChoosingATeamListsAndSelectsItsEmployments() As Task
            Dim business = Guid.NewGuid(), department = Guid.NewGuid(), team = Guid.NewGuid()
            Dim rows As New List(Of Object) From {New FST_Betriebe With {.BetriebUID = business, .Bezeichnung = "Hof"}, New FST_Abteilungen With {.AbteilungUID = department, .Bezeichnung = "Küche"}}
            Dim employments As New List(Of Guid)
            For Each name In {"Lind", "Esche", "Ahorn"}
                ' The person and their employment are added together, so rows.Last() below is this
                ' employment.
                Dim person As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = name, .Vorname = "Team"}
                rows.AddRange({person, New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = person.MitarbeiterUID, .StammbetriebUID = business, .StammabteilungUID = department}})
                employments.Add(DirectCast(rows.Last(), ADR_Beschäftigungen).BeschäftigungUID)
            Next
            ' Lind (index 0) and Ahorn (index 2) are put in the team. Esche is not.
            rows.AddRange({New ADR_TeamZuordnungen With {.BeschäftigungUID = employments(0), .TeamUID = team}, New ADR_TeamZuordnungen With {.BeschäftigungUID = employments(2), .TeamUID = team}})
            Store(rows.ToArray())
            Try
                Dim viewModel As New EmploymentMultiSelectViewModel(Contexts.ContextFactory, {business}, {department}, Nothing, False, Modes.MultiSelect, Guid.Empty, exceptionHandler:=New Rethrowing())
                Await viewModel.LoadDataAsync()
                ' Setting the team is not awaited here, so the test waits until the selection
                ' appears.
                viewModel.SelectedTeam = team
                Await WaitFor(Function() viewModel.HasSelectedEmployment)
                ' Only the two team members are listed, Ahorn (index 2) before Lind (index 0).
                Assert.Equal({employments(2), employments(0)}, viewModel.Employments.Select(Function(e) e.EmploymentUID))
                ' Choosing the team also ticks both of its employments.
                Assert.Equal({employments(2), employments(0)}, viewModel.GetSelectedEmploymentIds())

                ' Two reloads that overlap leave the last list listened to.
                Await Task.WhenAll(viewModel.LoadDataAsync(), viewModel.LoadDataAsync())
                ' If the view model still listened to an older list, these changes would not be
                ' reflected in HasSelectedEmployment.
                viewModel.SetAllEmploymentsSelectedState(True)
                viewModel.SetAllEmploymentsSelectedState(False)
                Assert.False(viewModel.HasSelectedEmployment)
            Finally
                ' Team rows go first, because they reference the employments removed next.
                RemoveRows(Function(c) c.ADR_TeamZuordnungenSet, Function(x) x.TeamUID = team)
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) employments.Contains(x.BeschäftigungUID))
                RemoveRows(Function(c) c.ADRSet, Function(x) x.Vorname = "Team" AndAlso (x.Name = "Lind" OrElse x.Name = "Esche" OrElse x.Name = "Ahorn"))
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department)
            End Try
        End Function
    End Class
End Namespace
