Imports Lorvator.DataModels.HumanResources
Imports Repositories.Employments
Imports ViewModels.Employments
Imports Xunit

Namespace DataTests
    ''' <summary>An employment's roles and the rights they give, through 012's employments unit of work on MariaDB.</summary>
    Public Class EmploymentRolesAndRightsTests
        ''' <summary>
        ''' Tests the employments unit of work on role assignments. The roles view model is expected
        ''' to list an employment's roles by sort id before name. Rights are expected to come only
        ''' from assignments that have no end date or that end today or later. Roles, assignments
        ''' and rights are written straight into their tables and removed in each Finally block.
        ''' </summary>
        <Fact>
        Public Async Function RolesAreShownBySortIdThenName() As Task
            Dim employmentId = Guid.NewGuid()
            ' Alpha has the higher SortId, so the expected order of Zeta then Alpha shows that
            ' sort id wins over alphabetical order.
            Dim roles = {New FST_Mitarbeiterrollen With {.RolleUID = Guid.NewGuid(), .Bezeichnung = "Alpha", .SortId = 2},
                         New FST_Mitarbeiterrollen With {.RolleUID = Guid.NewGuid(), .Bezeichnung = "Zeta", .SortId = 1}}
            Store(roles(0), roles(1),
                  New ADR_Rollen With {.ZuweisungUID = Guid.NewGuid(), .BeschäftigungUID = employmentId, .RolleUID = roles(0).RolleUID},
                  New ADR_Rollen With {.ZuweisungUID = Guid.NewGuid(), .BeschäftigungUID = employmentId, .RolleUID = roles(1).RolleUID})
            ' The ids are taken before the Try so the cleanup can remove exactly these role rows.
            Dim roleIds = roles.Select(Function(r) r.RolleUID).ToList()
            Try
                Dim viewModel As New EmployeeRolesAssignmentsViewModel(New EmploymentsUnitOfWork(Contexts.ContextFactory), New Rethrowing())
                Await viewModel.LoadRolesAsync(employmentId)
                Assert.Equal({"Zeta", "Alpha"}, viewModel.Assignments.Select(Function(a) a.RoleName))
            Finally
                RemoveRows(Function(c) c.ADR_RollenSet, Function(x) x.BeschäftigungUID = employmentId)
                RemoveRows(Function(c) c.FST_MitarbeiterrollenSet, Function(x) roleIds.Contains(x.RolleUID))
            End Try
        End Function

        <Fact>
        Public Sub RightsComeFromRolesWithoutEndOrEndingFromTodayOn()
            Dim employmentId = Guid.NewGuid()
            ' There are four end dates: none, today, next month and last month. The right at index
            ' i gets the value i, so only the role that ended last month, with value "3", should
            ' give no right.
            Dim ends As Date?() = {Nothing, Date.Today, Date.Today.AddMonths(1), Date.Today.AddMonths(-1)}
            Dim rows As New List(Of Object)
            For index = 0 To ends.Length - 1
                Dim roleId = Guid.NewGuid()
                rows.Add(New ADR_Rollen With {.ZuweisungUID = Guid.NewGuid(), .BeschäftigungUID = employmentId, .RolleUID = roleId, .GültigBis = ends(index)})
                rows.Add(New ADR_Rechte With {.RechtUID = Guid.NewGuid(), .MitarbeiterrolleUID = roleId, .Typ = HumanResourcesEnums.MitarbeiterrechteTypen.TeamdeskRechte, .Wert = CStr(index)})
            Next
            Store(rows.ToArray())
            Dim roleIds = rows.OfType(Of ADR_Rollen).Select(Function(r) r.RolleUID).ToList()
            Try
                Dim rights = New EmploymentsUnitOfWork(Contexts.ContextFactory).EmploymentRights.GetEmploymentRights(employmentId, HumanResourcesEnums.MitarbeiterrechteTypen.TeamdeskRechte)
                ' The values are sorted before comparing, so the order in which the rights come
                ' back is not part of the check.
                Assert.Equal({"0", "1", "2"}, rights.Select(Function(r) r.Value).OrderBy(Function(v) v))
            Finally
                RemoveRows(Function(c) c.ADR_RechteSet, Function(x) roleIds.Contains(x.MitarbeiterrolleUID.Value))
                RemoveRows(Function(c) c.ADR_RollenSet, Function(x) x.BeschäftigungUID = employmentId)
            End Try
        End Sub
    End Class
End Namespace
