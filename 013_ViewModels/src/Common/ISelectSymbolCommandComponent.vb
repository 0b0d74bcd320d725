' Exposes the symbol selection command to components that need it.
Namespace Common
    Public Interface ISelectSymbolCommandComponent

        Function GetSelectSymbolCommand() As ISelectSymbolCommand

    End Interface
End Namespace
