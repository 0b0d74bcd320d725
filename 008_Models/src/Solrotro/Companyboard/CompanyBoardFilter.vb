Imports HumanResourcesEnums

Namespace Solrotro.Companyboard
    ''' <summary>
    ''' Visibility scope for what the employee with EmploymentId may see. Unset Guid lists stay
    ''' Nothing, so callers must handle Nothing as well as empty.
    ''' </summary>
    Public Class CompanyBoardFilter

        Public Property EmploymentId As Guid

        ''' <summary>
        ''' Visible for all or visible for same dept or bu or teams e.g.
        ''' </summary>
        Public Property Visibility As Sichtbarkeitslevel

        ''' <summary>
        ''' Will be only used, if visibility is >= BuVisibility
        ''' </summary>
        Public Property Teams As IEnumerable(Of Guid)

        ''' <summary>
        '''  Will be only used, if visibility is >= BuVisibility
        ''' </summary>
        Public Property Businesses As IEnumerable(Of Guid)

        ''' <summary>
        '''  Will be only used, if visibility is >= DepartmentVisibility
        ''' </summary>
        Public Property Departments As IEnumerable(Of Guid)
    End Class
End Namespace
