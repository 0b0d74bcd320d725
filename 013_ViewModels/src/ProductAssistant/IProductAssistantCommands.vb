' Groups the getters for product assistant commands: checking the database connection, reading
' connection info from the environment, reading and setting the service broker state, and creating
' a serial-number file. IServiceBrokerEnabledCommand and IEnableServiceBrokerCommand take
' identical connection parameters.
Imports ViewModels.CustomerManagement

Namespace ProductAssistant
Public Interface IProductAssistantCommands

    Function GetCheckDatabaseConnectionCommand() As ViewModels.IO.Commands.ICheckDatabaseConnectionCommand

    Function GetConnectionFromEnvironmentCommand() As ViewModels.IO.Commands.IGetConnectionInfoFromEnvironmentCommand

    Function GetServiceBrokerEnabledCommand() As ProductAssistant.IServiceBrokerEnabledCommand

    Function GetEnableServiceBrokerCommand() As ProductAssistant.IEnableServiceBrokerCommand

    Function GetCreateSerialnumberFileCommand() As ICreateSerialnumbersFileCommand

End Interface
End Namespace
