' Builds a filter that decides which task folders one employment can see, as an expression Entity
' Framework can compose into SQL. A folder whose project has no team rows stays visible. Otherwise
' the employment must belong to a team whose assignment to that project is active today.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Models.HumanResources
Imports Models.TaskManagement
Imports ViewModels.TaskManagement

Namespace TaskManagement
Partial Public Class FoldersRepository
    Partial Private Class GetEmploymentTaskFolderQuery
        Private Shared Function GetTeamVisibilitiesQuery(context As Lorvator.DataModels.HumanResources.Entities, employmentId As Guid) As Expression(Of Func(Of TaskFolder, Boolean))
            ' Captured once, so the date is fixed when the expression is built, not when it runs.
            Dim currentDate = Today
            Dim visibleProjects = (
                From assignment In context.ProjektTeamsSet
                Where (assignment.Start Is Nothing OrElse assignment.Start <= currentDate) AndAlso
                (assignment.Ende Is Nothing OrElse assignment.Ende >= currentDate)
                Select New With {
                    .ProjektUID = assignment.ProjektUID,
                    .TeamUID = assignment.TeamUID
                }
            )
            Dim teams = (
                From teamAssignment In context.ADR_TeamZuordnungenSet
                Group teamAssignment By teamAssignment.TeamUID Into Group
                Select New With {
                    .TeamUID = TeamUID,
                    .EmploymentIds = (
                        From s In Group
                        Select s.BeschäftigungUID
                    )
                }
            )
            Dim projectIdsFromTeams = context.ProjektTeamsSet.Select(Function(assignments) assignments.ProjektUID)
            ' The first check ignores dates: a project whose only team assignment ended yesterday
            ' yields no active teams and hides the folder, while a project never given a team
            ' yields True.
            Return Function(folder) If(projectIdsFromTeams.Where(Function(pid) pid = folder.ProjectUID).Any(),
                teams.Where(Function(s) visibleProjects.Where(Function(folderTeam) folderTeam.ProjektUID = folder.ProjectUID).
                                                        Select(Function(ft) ft.TeamUID).
                                                        Contains(s.TeamUID)).
                      SelectMany(Function(s) s.EmploymentIds).
                      Contains(employmentId),
                True
            )
        End Function
    End Class
End Class
End Namespace
