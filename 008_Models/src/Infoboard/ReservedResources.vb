' Describes one reserved resource for the info board as plain properties, joining the reservation,
' its customer, and the resource with its type. The customer, department, check-in and check-out
' values may be Nothing, while From and Until are plain DateTime values.
Namespace Infoboard
  Public Class ReservedResources
    Public Property ReservedResourceUID As System.Guid
    Public Property CustomerUID As System.Nullable(Of System.Guid)
    Public Property CustomerCompanyName As System.String
    Public Property CustomerName As System.String
    Public Property CustomerTelefone As System.String
    Public Property ReservationUID As System.Guid
    Public Property ReservationNote As System.String
    Public Property BusinessUID As System.Guid
    Public Property CheckIn As System.Nullable(Of System.DateTime)
    Public Property CheckOut As System.Nullable(Of System.DateTime)
    Public Property DepartmentUID As System.Nullable(Of System.Guid)
    Public Property IsDeleted As System.Boolean
    ''' <summary>
    ''' From and Until are escaped in brackets because both are Visual Basic keywords, and after a
    ''' dot, as in entry.From, they need no brackets.
    ''' </summary>
    Public Property [From] As System.DateTime
    Public Property Guests As System.Int32
    Public Property NoShow As System.Boolean
    Public Property Title As System.String
    Public Property [Until] As System.DateTime
    Public Property ResourceUID As System.Guid
    Public Property ResourceColor As System.Int32
    Public Property ResourceName As System.String
    Public Property ResourceTypeUID As System.Guid
    Public Property ResourceTypeColor As System.Int32
    Public Property ResourceTypeName As System.String
  End Class
End Namespace
