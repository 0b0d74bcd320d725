' Report employment filter with two enum sequences, one for employment states and one for employee
' categories.
Namespace Reports
Public Interface IEmploymentFilterResolver

    ReadOnly Property EmploymentStates As IEnumerable(Of HumanResourcesEnums.Beschäftigungsstatus)

    ReadOnly Property EmployeeCategories As IEnumerable(Of HumanResourcesEnums.MitarbeiterKategorie)

End Interface
End Namespace
