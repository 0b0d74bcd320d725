Imports Models.Repositories
Imports HumanResourcesEnums

Namespace EmploymentRights
Public Interface IEmploymentRightsRepository

    Sub Add(ByVal right As EmploymentRight)

    Sub Delete(ByVal right As EmploymentRight)

    Sub MarkAsChanged(ByVal right As EmploymentRight)

    ''' <summary>
    ''' No SaveChanges here.
    ''' </summary>
    Sub ClearChanges()

    Function GetRight(ByVal id As Guid) As EmploymentRight

    ''' <summary>
    ''' Reads rights by role. GetEmploymentRights reads by employment and takes a nullable type,
    ''' where Nothing leaves the type unset.
    ''' </summary>
    Function GetRoleRights(ByVal roleId As Guid) As IList(Of EmploymentRight)

    ''' <summary>
    ''' Gets all rights for a employment. First considers the everyone rights and then the 
    ''' </summary>
    ''' <param name="employmentId">The employment's unique identifier.</param>
    ''' <param name="type">The right type to filter. Optional, default null.</param>
    ''' <returns>Returns the found rights.</returns>
    Function GetEmploymentRights(ByVal employmentId As Guid, Optional ByVal type As MitarbeiterrechteTypen? = Nothing) As IList(Of EmploymentRight)

End Interface
End Namespace
