Imports Lorvator.DataModels.HumanResources
Imports Models.Employees

Namespace Employees
    ''' <summary>
    ''' The contract data of employments: hours, days, wage, costs and salary.
    ''' </summary>
    Public Class ContractsRepository
        Implements IContractsRepository

        ''' <summary>
        ''' Supplies a fresh context for each query; the context is disposed after use.
        ''' </summary>
        Private ReadOnly _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Function GetContracts(employmentIds As IEnumerable(Of Guid)) As IEnumerable(Of Contract) Implements IContractsRepository.GetContracts
            ' A null argument becomes an empty list, so the result is then empty; the IDs are
            ' copied to a list before the query uses them.
            Dim ids = If(employmentIds, {}).ToList()
            Using context = _contextFactory.Invoke()
                ' An employment with several contract rows yields several contracts and one with
                ' none yields nothing; ToList runs the query before the context is disposed.
                Return context.ADR_BeschäftigungsvertragsdatenSet.Where(Function(x) ids.Contains(x.BeschäftigungUID)).
                    Select(Function(x) New Contract With {
                        .EmploymentUID = x.BeschäftigungUID,
                        .HourlyCosts = x.StandardStundenkosten,
                        .HourlyWage = x.StandardStundenlohn,
                        .MonthHours = x.Monatsstunden,
                        .MonthlySalary = x.Monatsgehalt,
                        .Salary = x.Gehalt,
                        .WeekHours = x.Wochenstunden,
                        .WeekDays = x.Wochentage}).ToList()
            End Using
        End Function
    End Class
End Namespace
