' Repository that builds EmploymentMissingsSummary entries for a date range, filtered by
' businesses, departments, employment categories and employment states.
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.MissingsSummary

Namespace MissingsSummary

    Public Interface IMissingsSummaryRepository

        ''' <summary>
        ''' Each filter is passed as a set of ids or enum values. filterEmploymentPeriod is a
        ''' separate flag beside the date range.
        ''' </summary>
        Function GetMissingsSummary(startDate As DateTime,
                                    endDate As DateTime,
                                    filterEmploymentPeriod As Boolean,
                                    businessIds As IEnumerable(Of Guid),
                                    departmentIds As IEnumerable(Of Guid),
                                    employmentCategories As IEnumerable(Of MitarbeiterKategorie),
                                    employmentStates As IEnumerable(Of Beschäftigungsstatus)) As IList(Of EmploymentMissingsSummary)

    End Interface


End Namespace
