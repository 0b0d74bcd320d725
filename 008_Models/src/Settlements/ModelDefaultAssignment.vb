' Holds one default link from a model (ModelUID) to a business, department and employment group,
' storing each name beside its UID, with an optional validity window; it carries data only.
Imports HumanResourcesEnums

Namespace Settlements
    Public Class ModelDefaultAssignment

        Public Property AssignmentUID As Guid

        ''' <summary>
        ''' Nullable, so an assignment may name no employee category.
        ''' </summary>
        Public Property EmployeeCategorie As MitarbeiterKategorie?

        Public Property ModelUID As Guid

        Public Property ValidFrom As Date?

        Public Property ValidTo As Date?

        Public Property BusinessUID As Guid

        Public Property BusinessName As String

        Public Property DepartmentUID As Guid

        Public Property DepartmentName As String

        Public Property EmploymentGroupUID As Guid

        Public Property EmploymentGroupName As String

    End Class
End Namespace
