' Carries the date interval and the business, department and employment-category sets that plans
' are filtered by.
Imports HumanResourcesEnums

Namespace Plans
    Public Class PlansFilterParameters
        Public Property IntervalStart As Date
        Public Property IntervalEnd As Date
        Public Property Businesses As IEnumerable(Of Guid)
        Public Property Departments As IEnumerable(Of Guid)
        Public Property EmploymentCategories As IEnumerable(Of MitarbeiterKategorie)

    End Class
End Namespace
