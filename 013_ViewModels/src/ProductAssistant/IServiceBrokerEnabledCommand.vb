' Declares reading the service broker state with the same connection parameters that
' IEnableServiceBrokerCommand takes, returning it as a Boolean.
Namespace ProductAssistant
Public Interface IServiceBrokerEnabledCommand

    Function GetServiceBrokerEnabledState(ByVal server As String, ByVal database As String, ByVal user As String, ByVal password As String, ByVal useIntegratedSecurity As Boolean) As Boolean

End Interface
End Namespace
