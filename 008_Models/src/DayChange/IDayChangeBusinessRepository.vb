Namespace DayChange
''' <summary>
''' Declares methods to access required businesses
''' </summary>
Public Interface IDayChangeBusinessRepository

    ''' <summary>
    ''' Loads all product business in the correct order to consider dependency.
    ''' </summary>
    ''' <param name="businessIds">unique businessIds</param>
    ''' <returns>businesses</returns>
    Function GetBusinesses(businessIds As IEnumerable(Of Guid)) As IEnumerable(Of Business)

End Interface
End Namespace
