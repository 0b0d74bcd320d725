' Bundles settlement models, surcharge groups and default assignments as three sequences carried
' together as one export result.
Imports HumanResourcesEnums

Namespace Settlements
    Public Class ModelExportResult

        Public Property Models As IEnumerable(Of SettlementModel)

        Public Property SurchargeGroups As IEnumerable(Of SurchargeGroup)

        Public Property DefaultAssignments As IEnumerable(Of ModelDefaultAssignment)

    End Class
End Namespace
