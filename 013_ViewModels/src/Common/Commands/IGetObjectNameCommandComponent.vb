' Exposes the object name command; the cashbook factory hands out the same type.
Namespace Common.Commands
    Public Interface IGetObjectNameCommandComponent

        Function GetGetObjectNameCommand() As IGetObjectNameCommand

    End Interface
End Namespace
