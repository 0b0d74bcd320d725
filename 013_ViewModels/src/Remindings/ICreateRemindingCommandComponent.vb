' Supplies an ICreateRemindingCommand through a single getter for callers that need one.
Namespace Remindings

Public Interface ICreateRemindingCommandComponent

    Function GetCreateRemindingCommand() As ICreateRemindingCommand

End Interface

End Namespace
