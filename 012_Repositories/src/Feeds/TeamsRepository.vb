' Reads teams as Team objects with a name and identifier. Teams can be selected by team
' identifiers, by an employment's team assignments, or by business identifiers. Each method
' creates a context from the injected factory and builds its query. It then materialises the query
' with ToList before the Using block disposes the context.
Imports System.Linq.Expressions
Imports Models.Feeds

Namespace Feeds
Public Class TeamsRepository
    Implements ITeamsRepository

    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(contextFactory))
        End If
        Me._contextFactory = contextFactory
    End Sub

    Public Function GetTeams(ids As IEnumerable(Of Guid)) As IEnumerable(Of Team) Implements ITeamsRepository.GetTeams
        If ids Is Nothing Then
            Throw New ArgumentNullException(NameOf(ids))
        End If
        Using context = Me._contextFactory.Invoke
            ' Keeps only teams whose identifier is in the supplied list, so an empty list gives an
            ' empty result.
            Return Me.GetTeams(context).Where(Function(x) ids.Contains(x.TeamUID)).ToList
        End Using
    End Function

    Public Function GetEmploymentTeams(employmentUID As Guid) As IEnumerable(Of Team) Implements ITeamsRepository.GetEmploymentTeams
        Using context = Me._contextFactory.Invoke
            ' Joins assignment rows to teams for one employment. Each matching assignment row
            ' yields one Team, taking the name from the team row and the identifier from the
            ' assignment.
            Return (From beschäfitgung In context.ADR_TeamZuordnungenSet
                    Join team In context.FST_TeamsSet On beschäfitgung.TeamUID Equals team.TeamUID
                    Where beschäfitgung.BeschäftigungUID = employmentUID
                    Select New Team() With {
                        .Name = team.Bezeichnung,
                        .TeamUID = beschäfitgung.TeamUID
                    }).ToList
        End Using
    End Function

    Public Function GetBusinessTeams(businessIds As IEnumerable(Of Guid)) As IEnumerable(Of Team) Implements ITeamsRepository.GetBusinessTeams
        Using context = Me._contextFactory.Invoke
            ' Unlike GetTeams, a Nothing list is not rejected but replaced with an empty array, so
            ' the call returns an empty list.
            businessIds = If(businessIds, New Guid() {})
            Return (From team In context.FST_TeamsSet
                    Where businessIds.Contains(team.BetriebUID)
                    Select New Team() With {
                        .Name = team.Bezeichnung,
                        .TeamUID = team.TeamUID}).ToList
        End Using
    End Function

    Private Function GetTeams(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of Team)
        Return context.FST_TeamsSet.Select(Function(x) New Team() With {
                    .Name = x.Bezeichnung,
                    .TeamUID = x.TeamUID})
    End Function
End Class
End Namespace
