' Plain data holder linking a customer to a partner by Guid. It also holds a validity period, a
' sort position, and the partner's category, group and state Guids with their names, colors and a
' state icon.
Namespace CustomerManagement
Public Class CustomerPartner
    Public Property CustomerPartnerUID As Guid
    Public Property CustomerUID As Guid

    Public Property PartnerUID As Guid
    Public Property PartnerName As String
    Public Property PartnerFunction As String
    Public Property Note As String
    Public Property SortId As Integer

    Public Property ValidFrom As Date
    Public Property ValidTo As Date?

    Public Property CategoryUID As Guid?
    Public Property CategoryName As String
    Public Property CategoryColor As Integer

    Public Property GroupUID As Guid?
    Public Property GroupName As String
    Public Property GroupColor As Integer

    Public Property StateUID As Guid?
    Public Property StateName As String
    Public Property StateColor As Integer
    ''' <summary>
    ''' Raw icon bytes; Nothing unless assigned.
    ''' </summary>
    Public Property StateIcon As Byte()
End Class
End Namespace
