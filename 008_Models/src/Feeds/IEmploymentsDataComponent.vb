Namespace Feeds
    ''' <summary>
    ''' Repository für die Employments.
    ''' </summary>
    ''' <remarks>
    ''' Da es sich um Planungs- und Reportingdaten handelt, deshalb IReadOnlyEmployment.
    ''' </remarks>
    Public Interface IEmploymentsDataComponent
        ''' <summary>
        ''' The IEmploymentsRepository of Models.Feeds, not the one in Models.Employees.
        ''' </summary>
        ReadOnly Property Feeds_Employments() As IEmploymentsRepository
    End Interface
End Namespace
