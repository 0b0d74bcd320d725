' Exports a single ExportableReport or a whole ReportPortfolio through an ExportProvider. It also
' displays a report by identifier with a filter resolver, or displays a portfolio, handing the
' output to a caller-supplied Action of Object.
Imports Models.Reports

Namespace Reports
Public Interface IReportsProviderCommand

    Sub Export(ByVal report As ExportableReport, ByVal exporter As ExportProvider)

    Sub Export(portfolio As ReportPortfolio, exporter As ExportProvider)

    ''' <summary>
    ''' The displayFunction argument receives the output as an untyped Object, so it must know what
    ''' type to expect.
    ''' </summary>
    Sub DisplayReport(ByVal reportId As HumanResourcesEnums.Reports, ByVal parameters As IReportFilterResolver, ByVal displayFunction As Action(Of Object))

    Sub DisplayPortfolio(portfolio As ReportPortfolio, displayFunction As Action(Of Object))

End Interface
End Namespace
