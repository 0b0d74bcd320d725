' Mutable record for one contract article, holding default amounts, account numbers, validity
' dates and the names, short names and colors of its category and group beside their nullable
' Guids.
Namespace CustomerManagement
Public Class ContractArticle

  Public Property ArticleUID As System.Guid
  Public Property BookingAccount As Integer
  Public Property Color As Integer
  Public Property DefaultAmountBrutto As Single
  Public Property DefaultAmountNetto As Single
  Public Property DefaultAmountTax As Single
  ''' <summary>
  ''' ExportAccount alone is nullable; BookingAccount and SalesAccount are plain Integer and read 0
  ''' when unset.
  ''' </summary>
  Public Property ExportAccount As System.Nullable(Of Integer)
  Public Property LorvatorAccountUID As System.Nullable(Of System.Guid)
  Public Property Id As Integer
  Public Property IsDeleted As Boolean
  Public Property MoneyAccountUID As System.Nullable(Of System.Guid)
  Public Property Name As String
  Public Property Note As String
  Public Property SalesAccount As Integer
  Public Property Shortname As String
  Public Property SortId As Integer
  Public Property ValidFrom As Date
  Public Property ValidTo As System.Nullable(Of Date)
  Public Property CategoryUID As System.Nullable(Of System.Guid)
  ''' <summary>
  ''' Colors are plain Integer, so they read 0 even when the related Guid is Nothing.
  ''' </summary>
  Public Property CategoryColor As Integer
  Public Property CategoryName As String
  Public Property CategoryShortname As String
  Public Property GroupUID As System.Nullable(Of System.Guid)
  Public Property GroupColor As Integer
  Public Property GroupName As String
  Public Property GroupShortname As String

End Class
End Namespace
