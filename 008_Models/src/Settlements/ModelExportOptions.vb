' Export settings for one model: the exported value, field type and target, optional money account
' and account ids, the booking date choice, and booking note and text.
Imports HumanResourcesEnums.Settlements

Namespace Settlements
  Public Class ModelExportOptions
    Public Property ModelId As Guid
    Public Property ExportValue As ModelExportValues
    Public Property FieldType As ModelExportFieldTypes
    Public Property Target As ModelTargets
    Public Property MoneyAccountId As Guid?
    Public Property AccountId As Guid?
    Public Property BookingDate As ModelBookingDate
    Public Property BookingNote As String 'slimText
    Public Property BookingText As String 'mediumtext
  End Class
End Namespace
