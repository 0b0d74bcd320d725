' Extends a list employment with lists of contact ways and addresses. The constructor keeps the
' given ListEmployment in Base and copies each of its inherited properties into this object, so
' both hold the same values afterwards.
Namespace Solrotro.Companyboard
    Public Class DetailEmployment
        Inherits ListEmployment

        ''' <summary>
        ''' The constructor leaves this, like Addresses, as Nothing until a caller assigns it.
        ''' </summary>
        Public Property ContactWays As IList(Of ContactWay)

        Public Property Addresses As IList(Of Address)

        Public Property Base As ListEmployment

        Public Sub New(employment As ListEmployment)

            Base = employment

            ' These are shallow copies: Icon and Teams end up referring to the same array and
            ' sequence as the source. A property added to ListEmployment but not copied here keeps
            ' its default.
            With employment
                MyBase.EmploymentId = .EmploymentId
                MyBase.EmployeeId = .EmployeeId
                MyBase.Name = .Name
                MyBase.EmploymentDescription = .EmploymentDescription
                MyBase.Color = .Color
                MyBase.SortPrefix = .SortPrefix
                MyBase.SortId = .SortId
                MyBase.Icon = .Icon
                MyBase.SortGroupName = .SortGroupName
                MyBase.SortGroupSortId = .SortGroupSortId
                MyBase.BusinessId = .BusinessId
                MyBase.BusinessName = .BusinessName
                MyBase.BusinessColor = .BusinessColor
                MyBase.BusinessSortId = .BusinessSortId
                MyBase.DepartmentId = .DepartmentId
                MyBase.DepartmentName = .DepartmentName
                MyBase.DepartmentColor = .DepartmentColor
                MyBase.DepartmentSortId = .DepartmentSortId
                MyBase.DefaultLocalContact = .DefaultLocalContact
                MyBase.DefaultMailContact = .DefaultMailContact
                MyBase.DefaultMobileContact = .DefaultMobileContact
                MyBase.Teams = .Teams
                MyBase.IsFavorite = .IsFavorite
                MyBase.IsBuddy = .IsBuddy
            End With
        End Sub
    End Class
End Namespace
