Imports Models.Repositories

Namespace CustomerManagement.ProcessList
''' <summary>
''' Defines methods to access process data.
''' </summary>
Public Interface IProcessListRepository

    ''' <summary>
    ''' Read-only contract. Processes are loaded singly or filtered by businesses, departments and
    ''' an IQuery, and are never added or saved.
    ''' </summary>
    Function GetProcess(ByVal processId As Guid) As Process

    ''' <summary>
    ''' Gets all processes for businesses and departments.
    ''' </summary>
    ''' <param name="businesses">The business's unique identifiers.</param>
    ''' <param name="departments">The department's unique identifiers.</param>
    ''' <param name="query">The query to filter processes.</param>
    ''' <returns>Returns the found processes.</returns>
    Function GetProcesses(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal query As IQuery(Of Process)) As IEnumerable(Of Process)

End Interface
End Namespace
