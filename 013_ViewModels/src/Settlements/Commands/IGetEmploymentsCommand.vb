' Specifies employment lookups over a date interval with an optional settlement type id: one
' employment by id, several by a set of ids, or a company's employments filtered by categories
' minus excluded ids.
Imports Models.Settlements
Imports HumanResourcesEnums

Namespace Settlements.Commands
    Public Interface IGetEmploymentsCommand
        Function GetEmployment(employmentId As Guid, intervalStart As Date, intervalEnd As Date, settlementTypeId As Guid?) As Employment

        Function GetEmployments(employmentIds As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date, settlementTypeId As Guid?) As IList(Of Employment)

        Function GetEmployments(companyId As Guid, categories As IEnumerable(Of MitarbeiterKategorie), intervalStart As Date, intervalEnd As Date, exclude As IEnumerable(Of Guid), settlementTypeId As Guid?) As IList(Of Employment)

    End Interface
End Namespace
