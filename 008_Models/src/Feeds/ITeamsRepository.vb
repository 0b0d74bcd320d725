Imports Models.TaskManagement

Namespace Feeds
    ''' <summary>
    ''' Read-only team lookups: by team ids, by one member employment, or by business ids. No change
    ''' methods are declared.
    ''' </summary>
    Public Interface ITeamsRepository

        ''' <summary>
        ''' Liefert die Teams zu den gegebenen IDs.
        ''' </summary>
        Function GetTeams(ids As IEnumerable(Of Guid)) As IEnumerable(Of Team)

        ''' <summary>
        ''' Gibt alle Teams, in denen die angegebene Anstellung Mitglied ist, zurück.
        ''' </summary>
        Function GetEmploymentTeams(ByVal employmentUID As Guid) As IEnumerable(Of Team)


        ''' <summary>
        ''' Liefert alle Teams,welche dem BusinessCase zugeordnet sind.
        ''' </summary>
        Function GetBusinessTeams(ByVal businessIds As IEnumerable(Of Guid)) As IEnumerable(Of Team)

    End Interface
End Namespace
