' Central factory for the reporting feature. It returns the report provider command, employment
' selection, report groups, sort collections, parameters, printing, report info, export providers,
' the local base folder path and object name lookup. The provider command optionally takes an
' IWindowDependentReportsFactory, so features tied to one window, such as printing a plan table,
' can be supplied per call.
Imports ViewModels.Employees.Command
Imports ViewModels.Reports.Common

Namespace Reports
Public Interface IReportsCommandFactory

    ''' <summary>
    ''' The windowDependentReportsFactory argument defaults to Nothing when omitted.
    ''' </summary>
    Function GetReportsCommand(Optional ByVal windowDependentReportsFactory As IWindowDependentReportsFactory = Nothing) As IReportsProviderCommand

    Function GetSelectEmployment() As ISelectEmploymentCommand

    ''' <summary>
    ''' The doubled Get in the name comes from prefixing the command type IGetReportGroupsCommand
    ''' with Get.
    ''' </summary>
    Function GetGetReportGroupsCommand() As IGetReportGroupsCommand

    Function GetGetReportSortCollectionsCommand() As IGetReportSortCollectionsCommand

    Function GetReportParametersCommand() As IReportParametersCommand

    Function GetPrintReportsCommand() As IPrintReportCommand

    Function GetReportInfoResolver() As IReportInfoResolver

    Function GetExportProvidersCommand() As IGetExportProvidersCommand

    ''' <summary>
    ''' The Global qualifier resolves ViewModels from the root namespace, so a nested namespace with
    ''' the same name cannot shadow it.
    ''' </summary>
    Function GetLocalBaseFolderCommand() As Global.ViewModels.Common.Commands.IGetLocalBaseFolderPathCommand

    Function GetGetObjectNameCommand() As Global.ViewModels.Common.Commands.IGetObjectNameCommand

End Interface
End Namespace
