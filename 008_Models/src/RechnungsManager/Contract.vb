' Carries one recurring contract's billing data: the amount and its tax, bank details, interval,
' start and optional end date, and the sales and tax account numbers. It has only properties and
' no logic.
Imports HumanResourcesEnums

Namespace RechnungsManager
Public Class Contract

  Public Property Amount As Decimal

  Public Property ArticleId As Integer

  Public Property BankAccountHolder As String

  Public Property BankAccountNumber As String

  Public Property BankCode As String

  Public Property BankName As String

  Public Property BankUsage1 As String

  Public Property BankUsage2 As String

  Public Property ContractNumber As Integer

  Public Property CustomerId As Integer

  Public Property DeadlineDay As Integer

  Public Property Debitor As Integer

  Public Property Email As String

  ''' <summary>
  ''' EndDate is nullable, so a contract can run without an end date, while StartDate always holds a
  ''' value.
  ''' </summary>
  Public Property EndDate As Nullable(Of Date)

  Public Property Interval As VertragsIntervalle

  Public Property IsNettoAmount As Boolean

  Public Property Name As String

  Public Property NeedsBill As Boolean

  Public Property Note As String

  Public Property PaymentId As Integer

  Public Property SalesAccount As Integer

  Public Property Service As Integer

  Public Property StartDate As Date

  Public Property StateId As Integer

  Public Property TaxAccount As Integer

  Public Property TaxAmount As Decimal

End Class
End Namespace
