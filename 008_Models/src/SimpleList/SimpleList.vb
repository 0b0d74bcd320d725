' Describes a named, sortable list that belongs to a business and a department and may optionally
' belong to a customer. It points at another record through LinkTyp and LinkUID.
Namespace SimpleList

    Public Class SimpleList
        Public Property ListUID As Guid
        Public Property BusinessUID As Guid
        Public Property BusinessName As String
        Public Property BusinessShortName As String
        Public Property DepartmentUID As Guid
        ''' <summary>
        ''' DepratmentName keeps its spelling as it stands. It pairs with DepartmentUID and
        ''' DepartmentShortName.
        ''' </summary>
        Public Property DepratmentName As String
        Public Property DepartmentShortName As String
        ''' <summary>
        ''' CustomerUID is the only nullable key here, so a list can exist without any customer.
        ''' </summary>
        Public Property CustomerUID As Guid?
        Public Property CustomerName As String
        Public Property Name As String
        Public Property ShortName As String
        Public Property Sort As Integer
        Public Property LinkTyp As HumanResourcesEnums.SimpleListLinkTypen
        Public Property LinkUID As Guid
        Public Property State As HumanResourcesEnums.SimpleListStatus

#Region "Not used in Typescript"

#End Region

#Region "Extension Methods"

#End Region
    End Class

End Namespace
