' Fills a ReportParametersViewModel in one of two ways. The first tries defaults for a report
' identifier, optionally from user options. The second takes an untyped params object and an
' optional report identifier, which defaults to Nothing.
Imports ViewModels.Reports

Namespace Reports
Public Interface IReportParametersCommand

    ''' <summary>
    ''' The Try prefix means the method returns nothing, so callers cannot tell whether defaults
    ''' were set.
    ''' </summary>
    Sub TrySetDefaultParameters(ByVal reportId As HumanResourcesEnums.Reports, ByVal parametersViewmodel As ReportParametersViewModel, ByVal useUserOptions As Boolean)

    Sub SetParameters(ByVal params As Object, ByVal parametersViewmodel As ReportParametersViewModel, Optional reportId As HumanResourcesEnums.Reports? = Nothing)

End Interface
End Namespace
