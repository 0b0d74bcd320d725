' Returns the SideTerminal chosen for the money account whose id is passed.
Imports Models.Cashbook

Namespace Cashbook.Commands
    Public Interface ISelectSideTerminalCommand

        Function GetSideTerminal(moneyAccountUID As Guid) As SideTerminal

    End Interface
End Namespace
