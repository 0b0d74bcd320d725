' Customer record made of plain auto-properties. The imported enums give the types of Type and
' VIPLevel. Category, group and state are held as nullable Guids next to their own name and color
' values.
Imports HumanResourcesEnums

Namespace CustomerManagement
Public Class Customer
    Public Property CustomerUID As Guid
    Public Property City As String
    Public Property CompanyName As String
    Public Property FirstName As String

    Public Property Id As Integer
    Public Property LastName As String
    Public Property Name As String
    Public Property PostCode As String
    Public Property SearchName As String
    Public Property Street As String

    Public Property Type As Kundentypen
    Public Property VIPLevel As KundenVIPLevel

    Public Property CreatedAt As Date?
    Public Property CreatedBy As Guid?

    ''' <summary>
    ''' CategoryColor is a plain Integer, so it reads 0 rather than Nothing when unset; only the
    ''' Guid can be Nothing.
    ''' </summary>
    Public Property CategoryUID As Guid?
    Public Property CategoryName As String
    Public Property CategoryColor As Integer

    Public Property GroupUID As Guid?
    Public Property GroupName As String
    Public Property GroupColor As Integer

    Public Property StateUID As Guid?
    Public Property StateColor As Integer
    Public Property StateName As String
    Public Property StateSortId As Integer
End Class
End Namespace
