Imports Models.Employments
Imports Repositories.Employments
Imports ViewModels.Employments
Imports ViewModels.Employments.Commands
Imports Xunit
Imports VbTests.DataTests.MariaDb

Namespace ViewModelsEmployments
    ''' <summary>An employment's role assignments on MariaDB.</summary>
    Public Class EmployeeRolesAssignmentsTests
        ''' <summary>
        ''' A second save after an edit has to update the row stored by the first save, not insert
        ''' another one.
        ''' </summary>
        <Fact>
        Public Sub AnAddedAssignmentsEndEditedAfterItsSaveIsStored()
            Dim employmentId = Guid.NewGuid()
            Dim role As New EmployeeRole With {.RoleUID = Guid.NewGuid(), .Name = "Kasse"}
            ' The role for AddAssignment comes from this fake, which always answers with the
            ' "Kasse" role.
            Dim picker = New InterfaceFake(Of ISelectEmployeeRoleCommand)().Answer("GetRole", Function(a) role).Instance
            Try
                Dim viewModel As New EmployeeRolesAssignmentsViewModel(New EmploymentsUnitOfWork(Contexts.ContextFactory), New Rethrowing(), selectEmployeeRoleCommand:=picker)
                ' A fresh employment id, so no stored assignments are loaded.
                viewModel.LoadRoles(employmentId)
                viewModel.AddAssignment()
                ' The first save stores the new assignment.
                viewModel.SaveChanges()

                ' Editing the already-saved assignment must mark the screen dirty again.
                viewModel.SelectedAssignment.ValidTo = Date.Today.AddDays(30)
                Assert.True(viewModel.HasUnsavedChanges)
                viewModel.SaveChanges()

                Using context = Contexts.ContextFactory.Invoke()
                    ' Single also fails if the second save inserted a second row. The cast matches
                    ' the nullable GültigBis column.
                    Assert.Equal(CType(Date.Today.AddDays(30), Date?), context.ADR_RollenSet.Single(Function(x) x.BeschäftigungUID = employmentId).GültigBis)
                End Using
            Finally
                ' Rows are found by the test's own employment id, so cleanup runs even after a
                ' failed assertion.
                RemoveRows(Function(c) c.ADR_RollenSet, Function(x) x.BeschäftigungUID = employmentId)
            End Try
        End Sub
    End Class
End Namespace
