' Plain data holder for one contract line: article and contract Guids, validity dates, quantity,
' prices and account numbers, with no logic.
Namespace CustomerManagement
Public Class ContractItem
    Public Property ItemUID As Guid
    Public Property ArticleUID As Guid
    Public Property ContractUID As Guid
    Public Property ArticleName As String
    Public Property ArticleDefaultPrice As Single
    Public Property ArticleColor As Integer

    Public Property ValidFrom As Date
    Public Property ValidTo As Date?

    Public Property Amount As Integer
    Public Property Price As Single
    ''' <summary>
    ''' Set independently; nothing in this class derives it from Amount and Price.
    ''' </summary>
    Public Property PriceTotal As Single

    Public Property BookingAccount As Integer
    Public Property SalesAccount As Integer
End Class
End Namespace
