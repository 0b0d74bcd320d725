Imports Models.Employees
Imports Models.Solrotro
Imports ViewModels.Services

Namespace Solrotro.Me
    ''' <summary>
    ''' The signed-in user's absence days of the current year on the Me page, in order of their day.
    ''' </summary>
    Public Class MyVacationsViewModel
        Inherits MyItemsViewModel(Of Absence)

        Public Sub New(repository As ISolrotroUnitOfWork, Optional services As IServicesFactory = Nothing)
            MyBase.New(repository, services)
        End Sub

        Protected Overrides Function GetItems(employmentId As Guid) As IList(Of Absence)
            Dim yearStart = New Date(Date.Today.Year, 1, 1)
            Return Repository.Absences.GetAbsences({employmentId}, yearStart, yearStart.AddYears(1).AddDays(-1)).OrderBy(Function(x) x.Day).ToList
        End Function
    End Class
End Namespace
