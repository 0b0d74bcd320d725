' Gives view models the current program, the user and the user's employment, the visibility level,
' the selected date and the preview flag.
Imports ViewModels.Employees

Namespace Services
    Public Interface IEnvironmentInfoProvider
        Function GetProgramId() As HumanResourcesEnums.ProgrammIds
        ''' <summary>
        ''' Returns a Guid?, which may have no value, so callers must check it before use.
        ''' </summary>
        Function GetUserEmploymentId() As Guid?
        Function GetUserEmploymentData() As Models.Employees.Employment
        Function GetUserId() As Guid
        Function GetUserName() As String
        Function GetVisibilityLevel() As HumanResourcesEnums.Sichtbarkeitslevel

        Function GetSelectedDate() As DateTime

        ''' <summary>
        ''' Returns the resolver for the user's business, company and department rights.
        ''' </summary>
        Function GetUserEmploymentRightsResolver() As IGetUserEmploymentRightsResolver

        Function GetAllowPreviewFunctions() As Boolean

    End Interface


End Namespace
