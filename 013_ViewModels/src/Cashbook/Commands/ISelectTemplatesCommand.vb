' Returns the booking templates available for the money account whose id is passed.
Imports System.Collections.Generic
Imports Models.Cashbook

Namespace Cashbook.Commands
    Public Interface ISelectTemplatesCommand

        Function GetTemplates(moneyAccount As Guid) As IEnumerable(Of BookingTemplate)

    End Interface
End Namespace
