' Records one contract payment: gross and tax amounts stored as Single, booking and pay days, a
' paid flag, and the sales and tax accounts it posts to.
Namespace RechnungsManager
Public Class ContractPayment

  Public Property AmountBrutto As Single

  Public Property AmountTax As Single

  Public Property BookingDay As Date

  Public Property ContractId As Integer

  Public Property IsPaid As Boolean

  Public Property Note As String

  Public Property Payday As Date

  Public Property PayBrutto As Single

  Public Property SalesAccount As Integer

  Public Property TaxAccount As Integer

  Public Property Text As String

End Class
End Namespace
