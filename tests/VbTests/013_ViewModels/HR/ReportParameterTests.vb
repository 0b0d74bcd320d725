Imports ViewModels.Reports
Imports Xunit

Namespace ViewModelsHR
    Public Class ReportParameterTests

        <Fact>
        Public Sub GetParameters_OffersTheOptionOfEachMappedInterfaceTheResolverInherits()
            ' The offered parameters come from the interfaces the given resolver type inherits,
            ' each one mapped to a report parameter.
            Dim options = ReportParameter.GetParameters(GetType(IReportFilterResolver)).ToList()

            Assert.Contains(ReportParameters.TimeRange, options)
            Assert.Contains(ReportParameters.BusinessAndDepartmentFilter, options)
            Assert.Contains(ReportParameters.ShowHours, options)
            ' No parameter is offered twice.
            Assert.Equal(options.Count, options.Distinct().Count())
            ' A Nothing type gives an empty result instead of an error.
            Assert.Empty(ReportParameter.GetParameters(Nothing))
        End Sub

    End Class
End Namespace
