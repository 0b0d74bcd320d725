' Describes exporting settlement models together with their default assignments and surcharge
' groups, and a parameterless model import returning a Boolean.
Imports Models.Settlements

Namespace Settlements.Commands
    Public Interface IExportModelsCommand
        Sub ExportModels(models As IEnumerable(Of SettlementModel), defaultAssignments As IEnumerable(Of ModelDefaultAssignment), surchargeGroups As IEnumerable(Of SurchargeGroup))

        Function ImportModels() As Boolean

    End Interface
End Namespace
