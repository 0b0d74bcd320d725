' Plain record of one booking on a day: account ids, optional category and group, money account,
' and single-precision expense and income amounts.
Namespace Settlements

    Public Class Booking

        Public Property Id As Guid
        Public Property AccountId As Guid
        Public Property AccountCategoryId As Guid?
        Public Property AccountGroupId As Guid?
        Public Property MoneyAccountId As Guid
        Public Property Day As DateTime
        Public Property Expenses As Single
        Public Property Income As Single

    End Class

End Namespace
