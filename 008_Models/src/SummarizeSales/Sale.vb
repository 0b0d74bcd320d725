' Describes one sales record by day and timestamp, with stock and location, staff and article
' dimensions. It also holds the gross and net amounts for sales and work, and the guest count.
Namespace SummarizeSales
Public Class Sale
    Public Property Day As DateTime
    Public Property TimeStamp As DateTime
    Public Property StockId As Integer
    Public Property Amount As Integer
    ''' <summary>
    ''' From here on, the dimension identifiers are nullable, so a sale may lack any of them.
    ''' StockId and Amount always hold a value.
    ''' </summary>
    Public Property CostCenterId As Integer?
    Public Property WaiterId As Integer?
    Public Property TishId As Integer?
    Public Property TerminalId As Integer?
    Public Property RoomId As Integer?
    Public Property ArticleId As Integer?
    Public Property ArticleGroupId As Integer?
    Public Property MainGroupId As Integer?
    Public Property CategoryId As Integer?
    Public Property ProtelAccountId As Integer?
    Public Property PaymentId As Integer?
    Public Property BruttoSales As Double
    Public Property BruttoWork As Double
    Public Property NettoSales As Double
    Public Property NettoWork As Double
    Public Property Guests As Integer
End Class
End Namespace
