' Contract for settlement models with queued edits. GetAll takes an optional showDeleted flag that
' defaults to False.
Namespace Settlements

    Public Interface ISettlementModelsRepository
        Sub Add(ByVal model As SettlementModel)
        Sub Delete(ByVal model As SettlementModel)
        Sub MarkAsChanged(ByVal model As SettlementModel)

        Function GetAll(Optional ByVal showDeleted As Boolean = False) As IEnumerable(Of SettlementModel)

        Sub ClearChanges()

    End Interface

End Namespace
