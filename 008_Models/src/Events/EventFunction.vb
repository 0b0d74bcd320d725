' Describes one function slot of an event, with an optional parent, a time range, and key/name
' pairs for the business, category, contact, department, editor, group, team and type it relates
' to.
Imports HumanResourcesEnums.Events
Imports System.Runtime.Serialization


Namespace Events
<DataContract()>
Public Class EventFunction
    Public Property Id As Guid
    Public Property EventId As Guid
    Public Property ParentId As Guid?

    Public Property Color As Integer
    Public Property Name As String
    Public Property Shortname As String
    Public Property SortId As Integer
    ''' <summary>
    ''' Only State carries DataMember, so data-contract serialization writes and reads this property
    ''' alone.
    ''' </summary>
    <DataMember()>
    Public Property State As FunctionStates
    Public Property Text As String


    Public Property From As Date?
    Public Property Until As Date?


    Public Property BusinessId As Guid?
    Public Property BusinessName As String

    Public Property CategoryId As Guid?
    Public Property CategoryName As String

    Public Property ContactId As Guid?
    Public Property ContactName As String

    Public Property DepartmentId As Guid?
    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String

    Public Property EditorId As Guid?
    Public Property EditorName As String

    Public Property GroupId As Guid?
    Public Property GroupName As String

    Public Property TeamId As Guid?
    Public Property TeamName As String

    Public Property TypeId As Guid?
    Public Property TypeIcon As Byte()

    ''' <summary>
    ''' Makes a shallow copy via MemberwiseClone, so the TypeIcon array is shared with the original.
    ''' </summary>
    Public Function Copy() As EventFunction
        Return Me.MemberwiseClone()
    End Function
End Class
End Namespace
