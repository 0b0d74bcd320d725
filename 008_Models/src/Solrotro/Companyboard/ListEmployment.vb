' Flat record of one employment that joins employee and employment ids with its business and
' department, each with a name, color and sort key. It also carries default contact strings, team
' ids and favorite and buddy flags. DetailEmployment inherits it and copies every property in its
' constructor, so a new property here needs a matching line there.
Namespace Solrotro.Companyboard
    Public Class ListEmployment

        Public Property EmploymentId As Guid

        Public Property EmployeeId As Guid

        Public Property Name As String

        ''' <summary>
        '''  This is employment description, not employee description
        ''' </summary>
        Public Property EmploymentDescription As String

        ''' <summary>
        ''' Relation color
        ''' </summary>
        Public Property Color As Integer
        Public Property SortPrefix As String
        Public Property SortId As Integer
        ''' <summary>
        ''' Raw bytes; DetailEmployment shares this array by reference instead of copying its
        ''' contents.
        ''' </summary>
        Public Property Icon As Byte()
        Public Property SortGroupName As String
        Public Property SortGroupSortId As Integer
        Public Property BusinessId As Guid

        ''' <summary>
        ''' Bereich
        ''' </summary>
        Public Property BusinessName As String
        Public Property BusinessColor As Integer
        Public Property BusinessSortId As Integer
        Public Property DepartmentId As Guid

        ''' <summary>
        ''' Abteilung
        ''' </summary>
        Public Property DepartmentName As String
        Public Property DepartmentColor As Integer
        Public Property DepartmentSortId As Integer
        Public Property DefaultLocalContact As String
        Public Property DefaultMobileContact As String
        Public Property DefaultMailContact As String

        ''' <summary>
        ''' Teams of this employee
        ''' </summary>
        Public Property Teams As IEnumerable(Of Guid)
        Public Property IsFavorite As Boolean

        Public Property IsBuddy As Boolean

    End Class
End Namespace
