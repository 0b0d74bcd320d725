' Holds one delivery as plain properties with no behaviour. It carries the GUIDs that tie it to a
' business, customer, department and editor, plus an optional address and process. It also holds
' the receiver's postal address, order and send dates, net and gross prices with tax, a tracking
' id and the delivery type's id, icon and name.
Namespace CustomerManagement
    Public Class DeliveryInfo

        Public Property DeliveryUID As Guid
        Public Property AddressUID As Guid?
        Public Property BusinessUID As Guid
        Public Property CustomerUID As Guid
        Public Property DepartmentUID As Guid
        Public Property EditorUID As Guid
        Public Property ProcessUID As Guid?

        Public Property AdditionalInfo As String
        Public Property City As String
        Public Property Content As String
        Public Property Note As String
        Public Property OrderDate As Date
        Public Property PostCode As String
        Public Property PriceBrutto As Single
        Public Property PriceNetto As Single
        Public Property Receiver As String
        ''' <summary>
        ''' Nullable, so a delivery may carry no send date while OrderDate always holds a value.
        ''' </summary>
        Public Property SentDate As Date?
        Public Property Street As String
        Public Property Tax As Single
        Public Property Title As String
        Public Property TrackingId As String

        ''' <summary>
        ''' The type is optional; its icon is kept as raw bytes next to its name.
        ''' </summary>
        Public Property TypeUID As Guid?
        Public Property TypeIcon As Byte()
        Public Property TypeName As String

    End Class
End Namespace
