' Edits one DefaultWorkingTimeException together with an IEnumNamesService and reports the outcome
' as a Boolean.
Imports Models
Imports Models.EmployeesAdministration.Employment
Imports ViewModels.Services

Namespace Common
    Public Interface IEditDefaultWorkingTimeExceptionCommand

        Function EditDefaultWorkingTimeException(ByVal defaultWorkingTimeException As DefaultWorkingTimeException, ByVal enumNameService As IEnumNamesService) As Boolean

    End Interface
End Namespace
