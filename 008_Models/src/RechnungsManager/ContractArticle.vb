' Describes a contract article: its default price, whether that price is net, its tax, sales
' account and usage text.
Namespace RechnungsManager
Public Class ContractArticle

  Public Property DefaultPrice As Decimal
  Public Property IsPriceNetto As Boolean
  Public Property Id As Integer
  Public Property Name As String
  Public Property SalesAccount As Integer
  Public Property Tax As Decimal
  Public Property Usage As String

End Class
End Namespace
