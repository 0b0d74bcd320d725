' Returns one chosen Symbol and takes no input; the cashbook factory hands out this command.
Imports Models.Common

Namespace Common
    Public Interface ISelectSymbolCommand

        Function GetSymbol() As Symbol

    End Interface
End Namespace
