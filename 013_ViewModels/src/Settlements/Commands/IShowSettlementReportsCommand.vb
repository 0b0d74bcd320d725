' Opens reports for a settlement batch: a batch report, and a work proof filtered by employments
' and states that includes empty days unless told otherwise.
Imports System.Collections.Generic
Imports HumanResourcesEnums

Namespace Settlements.Commands
    Public Interface IShowSettlementReportsCommand

        Sub ShowBatchReport(batchId As Guid)

        Sub ShowWorkproof(batchId As Guid, employmentIds As IEnumerable(Of Guid), states As IEnumerable(Of ZeitenStatusEinsatz), Optional includeEmptyDays As Boolean = True)

    End Interface
End Namespace
