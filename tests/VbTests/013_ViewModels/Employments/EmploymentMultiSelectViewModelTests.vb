Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Employments.Multiselect
Imports Xunit
Imports VbTests.DataTests.MariaDb

Namespace ViewModelsEmployments
    ''' <summary>The employment multiselect on MariaDB.</summary>
    Public Class EmploymentMultiSelectViewModelTests
        <Fact>
        Public Sub ListsTheGivenBusinessAndDepartment_AndForeignEmploymentsOnlyWhenShown()
            Dim business = Guid.NewGuid(), department = Guid.NewGuid(), otherBusiness = Guid.NewGuid()
            Dim rows As New List(Of Object) From {
                New FST_Betriebe With {.BetriebUID = business, .Bezeichnung = "Hof"},
                New FST_Betriebe With {.BetriebUID = otherBusiness, .Bezeichnung = "Markt"},
                New FST_Abteilungen With {.AbteilungUID = department, .Bezeichnung = "Küche"}}
            Dim employments As New List(Of Guid)
            For Each employee In {("Sommer", business), ("Winter", otherBusiness), ("Herbst", business)}
                Dim person As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Name = employee.Item1, .Vorname = "Jana", .Kürzel = employee.Item1.Substring(0, 2)}
                Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = person.MitarbeiterUID,
                    .StammbetriebUID = employee.Item2, .StammabteilungUID = department}
                rows.AddRange({person, employment})
                employments.Add(employment.BeschäftigungUID)
            Next
            Store(rows.ToArray())
            Try
                Dim viewModel As New EmploymentMultiSelectViewModel(Contexts.ContextFactory, {business}, {department}, {employments(2)}, True, Modes.MultiSelect, Guid.Empty, exceptionHandler:=New Rethrowing())
                viewModel.DisplayForeign = False
                viewModel.LoadDataAsync().Wait()
                Assert.Equal({"Sommer, Jana"}, viewModel.Employments.Where(Function(e) employments.Contains(e.EmploymentUID)).Select(Function(e) e.EmployeeName))
                Assert.Equal("Hof", viewModel.Employments.Single(Function(e) e.EmploymentUID = employments(0)).FactoryName)

                viewModel.DisplayForeign = True
                viewModel.LoadDataAsync().Wait()
                Assert.Equal({employments(0), employments(1)}, viewModel.Employments.Where(Function(e) employments.Contains(e.EmploymentUID)).Select(Function(e) e.EmploymentUID))
            Finally
                RemoveRows(Function(c) c.ADR_BeschäftigungenSet, Function(x) employments.Contains(x.BeschäftigungUID))
                RemoveRows(Function(c) c.ADRSet, Function(x) x.Vorname = "Jana" AndAlso (x.Name = "Sommer" OrElse x.Name = "Winter" OrElse x.Name = "Herbst"))
                RemoveRows(Function(c) c.FST_BetriebeSet, Function(x) x.BetriebUID = business OrElse x.BetriebUID = otherBusiness)
                RemoveRows(Function(c) c.FST_AbteilungenSet, Function(x) x.AbteilungUID = department)
            End Try
        End Sub
    End Class
End Namespace
