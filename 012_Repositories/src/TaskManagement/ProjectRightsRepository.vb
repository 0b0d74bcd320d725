' Collects the read, write and delete rights an employment has on projects, through direct project
' membership and through membership in teams assigned to projects. Each call opens its own context
' from the injected factory, loads the employment's team UIDs, then adds direct-member rows
' followed by team rows to one list.
Imports ExtensionMethods
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports Models.TaskManagement
Imports Models

Namespace TaskManagement
Public Class ProjectRightsRepository
    Implements Models.TaskManagement.IProjectRightsRepository

    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' A null factory is rejected here, so every later Invoke has a factory to call.
    ''' </summary>
    Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If
        _contextFactory = contextFactory
    End Sub

    Public Function GetProjectRights(employmentUID As Guid?) As IEnumerable(Of ProjectRights) Implements IProjectRightsRepository.GetProjectRights

        Using ctx As Entities = _contextFactory.Invoke()
            ' This check runs inside the Using, so a context is still created and disposed for a
            ' null UID.
            If employmentUID Is Nothing Then Return New List(Of ProjectRights)

            ' Materializing the team UIDs lets the later Contains become a set filter in the team
            ' query.
            Dim teamUIDs = (From x In ctx.ADR_TeamZuordnungenSet
                             Where x.BeschäftigungUID = employmentUID.Value
                             Select x.TeamUID).ToList 'Teammitglied

            Dim returnList As New List(Of ProjectRights)

            returnList.AddRange((From x In ctx.ProjektMitgliederSet
                                 Where x.BeschäftigungUID = employmentUID.Value
                                 Select New Models.TaskManagement.ProjectRights With
                                     {
                                        .DeleteRight = x.RechteLöschen,
                                        .EmploymentUID = employmentUID.Value,
                                        .ProjectUID = x.ProjektUID,
                                        .ReadRight = x.RechteLesen,
                                        .WriteRight = x.RechteSchreiben
                                     }).ToList) 'Projektmitglied

            ' Team rows set TeamUID but leave EmploymentUID unset. Nothing removes duplicates, so
            ' a project reached both directly and via a team appears more than once.
            returnList.AddRange((From x In ctx.ProjektTeamsSet
                                 Where teamUIDs.Contains(x.TeamUID)
                                 Select New ProjectRights With
                                 {
                                .DeleteRight = x.RechteLöschen,
                                .ProjectUID = x.ProjektUID,
                                .ReadRight = x.RechteLesen,
                                .TeamUID = x.TeamUID,
                                .WriteRight = x.RechteSchreiben
                                 }).ToList)
            Return returnList
        End Using

    End Function


End Class
End Namespace
