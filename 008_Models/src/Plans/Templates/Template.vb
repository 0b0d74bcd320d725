' Models reusable plan templates: a Template belongs to one business, has a name, and owns a list
' of TemplatePlan rows. Each row gives an amount, hours, break, optional From and Until, and a
' note. It also carries the id with the color, name, short name and sort id of its activity,
' business, cost center, department and workplace, plus an optional event. Display data therefore
' travels with the row itself.
Imports HumanResourcesEnums

Namespace Plans.Templates

    Public Class Template

        Public Property Id As Guid
        Public Property BusinessId As Guid
        Public Property Name As String
        ''' <summary>
        ''' Initialized to an empty list, so a new template can take plans without a null check.
        ''' </summary>
        Public Property Plans As IList(Of TemplatePlan) = New List(Of TemplatePlan)

    End Class

    Public Class TemplatePlan

        Public Property Id As Guid
        ''' <summary>
        ''' Refers back to the Id of the Template whose Plans list holds this row.
        ''' </summary>
        Public Property TemplateId As Guid
        Public Property Amount As Integer
        Public Property Break As Double
        ''' <summary>
        ''' Stored as full dates rather than the TimeSpan used by Shift, and either one may be
        ''' absent.
        ''' </summary>
        Public Property From As Date?
        Public Property Hours As Double
        Public Property Until As Date?
        Public Property Note As String

        Public Property ActivityId As Guid
        Public Property ActivityColor As Integer
        Public Property ActivityName As String
        Public Property ActivityShortname As String
        Public Property ActivitySortId As Integer

        Public Property BusinessId As Guid
        Public Property BusinessColor As Integer
        ''' <summary>
        ''' Paired with BusinessDayChangeType, taken from the Tageswechseltypen enum, copied from
        ''' the business.
        ''' </summary>
        Public Property BusinessDayChange As TimeSpan
        Public Property BusinessDayChangeType As Tageswechseltypen
        Public Property BusinessName As String
        Public Property BusinessShortname As String
        Public Property BusinessSortId As Integer

        Public Property CostcenterId As Guid
        Public Property CostcenterColor As Integer
        Public Property CostcenterName As String
        Public Property CostcenterSortId As Integer

        Public Property DepartmentId As Guid
        Public Property DepartmentColor As Integer
        Public Property DepartmentName As String
        Public Property DepartmentShortname As String
        Public Property DepartmentSortId As Integer

        ''' <summary>
        ''' The only nullable reference id here, so a template plan may have no event.
        ''' </summary>
        Public Property EventId As Guid?
        Public Property EventName As String

        Public Property WorkplaceId As Guid
        Public Property WorkplaceColor As Integer
        Public Property WorkplaceName As String
        Public Property WorkplaceShortname As String
        Public Property WorkplaceSortId As Integer

    End Class

End Namespace
