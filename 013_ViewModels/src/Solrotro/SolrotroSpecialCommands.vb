' Declares a search command that takes text, the wanted result types and an employment id, and
' returns SearchResult items.
Imports Models.Common
Imports Models.TaskManagement

Namespace Solrotro



    Namespace Commands.Search
        Public Interface ISolrotroSearchCommand
            Function Search(searchText As String, types As IEnumerable(Of SearchResultTypes), employmentId As Guid) As IList(Of SearchResult)
        End Interface

        ''' <summary>
        ''' Members take values 0 to 6 in declaration order, so inserting one renumbers those after
        ''' it.
        ''' </summary>
        Public Enum SearchResultTypes
            Document
            Employment
            Feed
            ListItem
            Meeting
            Note
            Task
        End Enum
    End Namespace

End Namespace
