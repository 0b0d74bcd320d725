Imports System.Linq.Expressions

Namespace Employees
''' <summary>
''' Declares list methods
''' </summary>
Public Interface IPresenceListRepository

    ''' <summary>
    ''' Loads the presence list for the given businesses and departments
    ''' </summary>
    ''' <param name="day">Day</param>
    ''' <param name="businesses">unique businessIds</param>
    ''' <param name="departments">unique departmentIds</param>
    ''' <returns>presence list entries</returns>
    Function GetPresenceList(ByVal day As Date, ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal getDeleted As Boolean) As IEnumerable(Of PresenceListEntry)

End Interface
End Namespace
