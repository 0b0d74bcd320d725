' Builds a filter expression that decides whether a task folder is visible to one employment. A
' project with no membership rows leaves its folders visible to everyone. A project with
' membership rows shows its folders only to employments whose membership is active today. The
' result is an expression tree, so callers can compose it into queries against the same context.
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Reflection.MethodBase

Namespace TaskManagement
Partial Public Class FoldersRepository
    Implements ITaskFoldersRepository, IDataComponent

    Private Class GetEmploymentTaskFolderQuery

        'Projekte mit gewollter Mitarbeiter-Verknüpfung wählen
        Private Shared Function GetEmploymentVisibilitiesQuery(context As Entities, employmentId As Guid) As Expression(Of Func(Of TaskFolder, Boolean))

            ' A membership counts as active when an empty Start or Ende leaves that side open.
            Dim VisibleForMembershipEndDateQuery =
                context.ProjektMitgliederSet.Where(Function(assignment) _
                                                             (assignment.Start Is Nothing OrElse
                                                              assignment.Start <= Today) AndAlso
                                                             (assignment.Ende Is Nothing OrElse
                                                              assignment.Ende >= Today)
                                              ).Select(Function(assignment) New With {assignment.ProjektUID, assignment.BeschäftigungUID})

            ' Any membership row marks a project as restricted, whatever its dates. If every
            ' membership has expired, its folders are hidden from all employments.
            Dim restrictedProjectsQuery = context.ProjektMitgliederSet.Select(Function(assignment) assignment.ProjektUID)

            ' Example: a project has only a membership that ended yesterday. It is restricted but
            ' has no active members, so this returns False for every employment.
            Return Function(folder) If(restrictedProjectsQuery.Where(Function(pid) pid = folder.ProjectUID).Any(),
                                      VisibleForMembershipEndDateQuery.Where(Function(s) s.ProjektUID = folder.ProjectUID).Select(Function(a) a.BeschäftigungUID).Contains(employmentId),
                                      True)
        End Function
    End Class

End Class
End Namespace
