' Declares turning the service broker on, given server, database, user, password and an
' integrated-security flag, with a Boolean result.
Namespace ProductAssistant
Public Interface IEnableServiceBrokerCommand

    Function SetServiceBrokerEnabled(ByVal server As String, ByVal database As String, ByVal user As String, ByVal password As String, ByVal useIntegratedSecurity As Boolean) As Boolean

End Interface
End Namespace
