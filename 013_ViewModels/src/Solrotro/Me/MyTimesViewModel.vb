Imports Models.Employees
Imports Models.Solrotro
Imports ViewModels.Services

Namespace Solrotro.Me
    ''' <summary>
    ''' The signed-in user's times on the Me page: each day of the current month with its worked
    ''' and absent times, of every state.
    ''' </summary>
    Public Class MyTimesViewModel
        Inherits MyItemsViewModel(Of DayTimesSummary)

        Public Sub New(repository As ISolrotroUnitOfWork, Optional services As IServicesFactory = Nothing)
            MyBase.New(repository, services)
        End Sub

        Protected Overrides Function GetItems(employmentId As Guid) As IList(Of DayTimesSummary)
            Return Repository.EmployeeTimesSummaries.GetMonthDayTimes(employmentId, Date.Today,
                                                                      [Enum].GetValues(GetType(HumanResourcesEnums.ZeitenStatusEinsatz)).Cast(Of HumanResourcesEnums.ZeitenStatusEinsatz),
                                                                      [Enum].GetValues(GetType(HumanResourcesEnums.FehlzeitenStatus)).Cast(Of HumanResourcesEnums.FehlzeitenStatus)).ToList
        End Function
    End Class
End Namespace
