Namespace Employments
''' <summary>
''' Declares methods to access communication channels
''' </summary>
Public Interface IEmploymentCommunicationChannelsRepository

    ''' <summary>
    ''' Loads all communication channels for the given employments
    ''' </summary>
    ''' <param name="employmentIds">unique employmentIds</param>
    ''' <returns>employment communication channels on success otherwise empty</returns>
    Function GetCommunicationChannels(employmentIds As IEnumerable(Of Guid)) As IList(Of EmploymentCommunicationChannels)

End Interface
End Namespace
