' Looks up a single employment by id through an EmploymentsRepository, which is created once from
' the context factory and reused for every call.
Imports Lorvator.DataModels.HumanResources
Imports Models.Employees
Imports Repositories.Employees
Imports ViewModels.Employees

Namespace Employees
Public Class GetEmploymentCommand
    Implements IGetEmploymentCommand

    Private _repository As EmploymentsRepository

    Sub New(ContextFactory As Func(Of Entities))
        MyBase.New()

        If ContextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(ContextFactory))
        End If

        ' The factory is checked before the repository is built, so a null factory fails here
        ' rather than on the first lookup.
        _repository = New EmploymentsRepository(ContextFactory)

    End Sub

    Function GetEmployment(Id As Guid) As Employment Implements IGetEmploymentCommand.GetEmployment
        Return _repository.GetEmployment(Id)
    End Function

End Class
End Namespace
