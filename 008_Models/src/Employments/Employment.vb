' Models one employment of an employee, tying it by Guid to company, cost center, group,
' workplace, business and department and holding their names, addresses and sort ids alongside
' dates, status and type. CopyFrom overwrites this instance's values with another's, field by
' field, so an existing object can take over new data in place.
Imports HumanResourcesEnums

Namespace Employments
''' <summary>
''' Class describes the employment.
''' </summary>
Public Class Employment
    Public Property EmploymentUID As Guid
    ''' <summary>
    ''' Links this employment to an Employee through that class's EmployeeUID.
    ''' </summary>
    Public Property EmployeeUID As Guid
    Public Property ActivityUID As Guid
    Public Property Category As MitarbeiterKategorie
    Public Property CompanyUID As Guid
    Public Property CostCenterUID As Guid
    Public Property EmployeeGroupUID As Guid
    ''' <summary>
    ''' The start, end and test-period dates are nullable; Nothing means the date is not set.
    ''' </summary>
    Public Property EmploymentEnd As Date?
    Public Property EmploymentNumber As Integer
    Public Property EmploymentStart As Date?
    Public Property EmploymentTestEnd As Date?
    Public Property EmploymentTestStart As Date?
    ''' <summary>
    ''' Raw image bytes; CopyFrom assigns the array reference, so both objects then share the same
    ''' array.
    ''' </summary>
    Public Property Foto As Byte()
    Public Property Name As String
    Public Property Nickname As String
    Public Property Note As String
    Public Property State As Beschäftigungsstatus
    Public Property Type As MitarbeiterTyp
    Public Property Firstname As String
    Public Property Lastname As String
    Public Property Code As Integer
    Public Property CompanyName As String
    Public Property CompanyStreet As String
    Public Property CompanyCity As String
    Public Property CompanyPostcode As String
    Public Property Street As String
    Public Property City As String
    Public Property PostCode As String
    Public Property FirstPhone As String
    Public Property SecondPhone As String
    Public Property ThirdPhone As String

    Public Property WorkplaceUID As Guid
    Public Property BusinessUID As Guid
    Public Property BusinessName As String
    Public Property BusinessSortId As Integer

    Public Property DepartmentUID As Guid
    Public Property DepartmentName As String
    Public Property DepartmentSortId As Integer

    ''' <summary>
    ''' Not copied by CopyFrom, so the target keeps its own limits object.
    ''' </summary>
    Public Property Limits As EmploymentLimits

    ''' <summary>
    ''' Copies every property except EmploymentUID and Limits from the given instance, so the target
    ''' keeps its own identity; a Nothing argument fails with a NullReferenceException on the first
    ''' read.
    ''' </summary>
    Public Sub CopyFrom(employment As Employment)
        Me.EmployeeUID = employment.EmployeeUID
        Me.ActivityUID = employment.ActivityUID
        Me.Category = employment.Category
        Me.CompanyUID = employment.CompanyUID
        Me.CostCenterUID = employment.CostCenterUID
        Me.EmployeeGroupUID = employment.EmployeeGroupUID
        Me.EmploymentEnd = employment.EmploymentEnd
        Me.EmploymentNumber = employment.EmploymentNumber
        Me.EmploymentStart = employment.EmploymentStart
        Me.EmploymentTestEnd = employment.EmploymentTestEnd
        Me.EmploymentTestStart = employment.EmploymentTestStart
        Me.Foto = employment.Foto
        Me.Name = employment.Name
        Me.Nickname = employment.Nickname
        Me.Note = employment.Note
        Me.State = employment.State
        Me.Type = employment.Type
        Me.Street = employment.Street
        Me.City = employment.City
        Me.PostCode = employment.PostCode
        Me.FirstPhone = employment.FirstPhone
        Me.SecondPhone = employment.SecondPhone
        Me.ThirdPhone = employment.ThirdPhone

        Me.WorkplaceUID = employment.WorkplaceUID
        Me.BusinessUID = employment.BusinessUID
        Me.BusinessName = employment.BusinessName
        Me.BusinessSortId = employment.BusinessSortId

        Me.DepartmentUID = employment.DepartmentUID
        Me.DepartmentName = employment.DepartmentName
        Me.DepartmentSortId = employment.DepartmentSortId

        ' Copied after the address and unit fields; the order does not matter because each
        ' assignment is independent of the others.
        Me.Firstname = employment.Firstname
        Me.Lastname = employment.Lastname
        Me.Code = employment.Code

        Me.CompanyCity = employment.CompanyCity
        Me.CompanyName = employment.CompanyName
        Me.CompanyPostcode = employment.CompanyPostcode
        Me.CompanyStreet = employment.CompanyStreet

    End Sub

End Class
End Namespace
