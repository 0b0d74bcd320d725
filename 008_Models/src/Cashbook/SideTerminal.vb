' Records a side terminal tied to one money account by MoneyAccountUID, with change money and
' active and deleted flags.
Namespace Cashbook

    Public Class SideTerminal
        Public Property SideTerminalUID As Guid
        Public Property MoneyAccountUID As Guid
        Public Property ChangeMoney As Decimal
        Public Property IsActive As Boolean
        Public Property IsDeleted As Boolean
        Public Property Name As String
    End Class

End Namespace
