Imports System.Linq.Expressions

Namespace Employees
''' <summary>
''' Declares the object to access required times
''' </summary>
Public Interface IRequiredTimesRepository

    ''' <summary>
    ''' Loads all requiredTimes for the given employees
    ''' </summary>
    ''' <param name="employmentIds">unique employmentIds</param>
    ''' <param name="intervalStart">Startdate as date</param>
    ''' <param name="intervalEnd">Enddate as date</param>
    ''' <returns>requiredTimes on success otherwise empty</returns>
    Function GetRequiredTimes(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IEnumerable(Of RequiredTime)

End Interface
End Namespace
