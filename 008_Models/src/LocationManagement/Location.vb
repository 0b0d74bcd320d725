' Carries one location record as plain auto-properties with no logic: address and contact data,
' guest capacity, optional coordinates, an optional validity window and partner link, and separate
' search fields.
Namespace LocationManagement
Public Class Location
    Public Property LocationUID As Guid
    Public Property Acronym As String
    Public Property Color As Integer
    Public Property ContactName As String
    Public Property ContactTelephone As String
    Public Property Description As String
    Public Property Latitude As Double?
    Public Property Longitude As Double?
    Public Property MaxGuests As Integer
    Public Property Note As String
    Public Property PostCode As String
    Public Property RemarkEmployees As String
    Public Property RemarkGuests As String
    Public Property SortId As Integer
    Public Property Street As String
    Public Property Town As String
    Public Property ValidFrom As Date?
    Public Property ValidUntil As Date?
    Public Property PartnerUID As Guid?
    Public Property Partner As String


    ''' <summary>
    ''' These search strings are independent properties; nothing in this class keeps them in step
    ''' with Description, PostCode or Town.
    ''' </summary>
    Public Property SearchDescription As String
    Public Property SearchPostCode As String
    Public Property SearchTown As String

    Public Property IsDeleted As Boolean

End Class
 
End Namespace
