' Data-contract container for one calculation's output, pairing the per-day settlement times with
' the absence results grouped by model.
Imports System.Runtime.Serialization
Imports HumanResourcesEnums

Namespace Settlements
<DataContract()>
Public Class CalculationResult

#Region " Properties "

    <DataMember()>
    Public Property SettlementTimes As List(Of SettlementTime)

    <DataMember()>
    Public Property Absences As List(Of EmploymentAbsenceResult)

#End Region

End Class

End Namespace
