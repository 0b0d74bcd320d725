Imports HumanResourcesEnums
Imports Models.Reports
Imports ViewModels.Reports
Imports Xunit

Namespace ViewModelsReports
    ''' <summary>
    ''' Runs the report view models on a reports unit of work whose repositories are all Nothing, so
    ''' preset, portfolio and group handling are checked without any data.
    ''' </summary>
    Public Class ReportViewModelTests

        <Fact>
        Public Sub APreset_ChoosesItsReport_AndItsValuesArePrintedWith()
            Dim employment = Guid.NewGuid()
            ' A month summary preset for one employment over March 2024, with one plan status and
            ' one stamp status.
            Dim preset = ReportFilterPreset.CreateMonthSummaryPreset(employment, #2024-03-01#, #2024-03-31#, {PlanStatus.InPlanung}, {ZeitenStatusEinsatz.Ausgewählt})
            Dim viewModel As New ReportViewModel(New NoReportsData())

            ' One call both picks the preset's report and fills the parameters from it.
            viewModel.SetPreset(preset)

            Assert.Equal(HumanResourcesEnums.Reports.MonthWorktimeSummary, viewModel.SelectedReportId)
            ' GetParameters reads the parameter view model's current state back out as one value
            ' object.
            Dim parameters = viewModel.Parameters.GetParameters()
            Assert.Equal(#2024-03-31#, parameters.EndDate)
            ' A preset made for one employment switches the parameters to that selected
            ' employment.
            Assert.True(parameters.UseSelectedEmployment)
            Assert.Equal(employment, parameters.SelectedEmploymentId)
            ' The stamp states come through as the preset gave them.
            Assert.Equal({ZeitenStatusEinsatz.Ausgewählt}, parameters.StampStates)

            ' A preset that leaves the dates open keeps those of the earlier one.
            viewModel.Parameters.SetPreset(New ReportFilterPreset With {.BusinessIds = {Guid.Empty}})
            Assert.Equal(#2024-03-01#, viewModel.Parameters.GetParameters().StartDate)
        End Sub

        <Fact>
        Public Sub AReportAddedToThePortfolio_IsAmongItsPages_AndIsNotAddedAgain()
            Dim viewModel As New ReportViewModel(New NoReportsData())
            viewModel.SetPreset(ReportFilterPreset.CreateMonthSummaryPreset(Guid.NewGuid(), #2024-03-01#, #2024-03-31#, {PlanStatus.InPlanung}, {ZeitenStatusEinsatz.Ausgewählt}))

            ' The second call adds nothing: the portfolio ends with one page, and
            ' CanAddReportToPortfolio is False once the current report is in it.
            viewModel.AddReportToPortfolio()
            viewModel.AddReportToPortfolio()

            Assert.False(viewModel.CanAddReportToPortfolio)
            Assert.Equal({HumanResourcesEnums.Reports.MonthWorktimeSummary}, viewModel.Portfolio.Items.Select(Function(p) p.ReportId).ToArray())
        End Sub

        <Fact>
        Public Sub EachGroupSlot_TakesTheFirstGroupTheReportOffersForIt()
            ' The empty group offers only the detail slot, while the business group offers
            ' intermediate slot 1 and the detail slot.
            Dim none = ReportGroup.GetEmptyGroup(GroupAvailability.DetailGroup)
            Dim business As New ReportGroup("Betrieb", "BetriebUID", "Betrieb", "Betrieb", GroupAvailability.IntermediateGroup1, GroupAvailability.DetailGroup)
            Dim parameters As New ReportParametersViewModel(New NoReportsData())

            ' Both groups can fill the detail slot, and the one listed first takes it, so the
            ' empty group wins there. No group offers intermediate slot 2, which stays Nothing.
            parameters.SetGroups({none, business})

            Dim resolver = parameters.GetParameters()
            Assert.Same(business, resolver.IntermediateGroup1)
            Assert.Null(resolver.IntermediateGroup2)
            Assert.Same(none, resolver.DetailGroup)
        End Sub

        ''' <summary>A reports unit of work the parameters never ask anything of.</summary>
        Private Class NoReportsData
            Implements IReportsUnitOfWork
            ''' <summary>
            ''' These auto-properties are never set, so each returns Nothing, and any member used on
            ''' them would throw.
            ''' </summary>
            Private ReadOnly Property Companies As Models.Assignment.ICompaniesRepository Implements IReportsUnitOfWork.Companies
            Private ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements IReportsUnitOfWork.Businesses
            Private ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements IReportsUnitOfWork.Departments
            Private ReadOnly Property Views As Models.Common.IViewsRepository Implements IReportsUnitOfWork.Views
            Private ReadOnly Property Settings As Models.Common.ISettingsRepository Implements IReportsUnitOfWork.Settings
            Private ReadOnly Property Documents As Models.Documents.IAttachmentsRepository Implements IReportsUnitOfWork.Documents
            Private ReadOnly Property TreeLists As Models.TreeLists.ITreeListRepository Implements IReportsUnitOfWork.TreeLists
        End Class
    End Class
End Namespace
