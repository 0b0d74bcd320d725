' Plain summary of one model's identity, colour, name, usage count and total value, without logic.
Namespace Settlements
Public Class ModelResultSummary

    Public Property ModelId As Guid

    Public Property ModelColor As Integer

    Public Property ModelName As String

    Public Property TimesUsed As Integer

    Public Property TotalValue As Decimal

End Class
End Namespace
