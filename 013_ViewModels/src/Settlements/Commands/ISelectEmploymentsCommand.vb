' Returns a company's employments within an interval, skipping excluded ids, with an optional
' settlement type id.
Imports Models.Settlements

Namespace Settlements.Commands
    Public Interface ISelectEmploymentsCommand

        Function GetEmployments(exclude As IEnumerable(Of Guid), companyId As Guid, intervalStart As Date, intervalEnd As Date, settlementTypeId As Guid?) As IList(Of Employment)

    End Interface
End Namespace
