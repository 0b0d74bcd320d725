' Exposes the RTF templates command to components that need it.
Namespace Common.Commands
    Public Interface IGetRtfTemplatesCommandComponent

        Function GetGetRtfTemplatesCommand() As IGetRtfTemplatesCommand

    End Interface
End Namespace
