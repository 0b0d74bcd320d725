' Factory interface that hands out the employee vacation summary command from Employees.Commands.
Imports ViewModels.Employees.Commands

Namespace Absences
    Public Interface IAbsencesCommandFactory

        Function GetEmployeeVacationSummaryCommand() As IGetEmployeeVacationSummaryCommand

    End Interface
End Namespace
