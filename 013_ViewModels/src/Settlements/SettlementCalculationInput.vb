' Groups the inputs passed together as one argument: a batch with its settlements, results and
' employments, the holidays, and lookup tables keyed by Guid. These are plain public fields with
' no logic.
Namespace Settlements

    Public Class SettlementCalculationInput

        Public Batch As Models.Settlements.Batch
        Public BatchSettlements As ICollection(Of Models.Settlements.Settlement)
        Public BatchResults As ICollection(Of Models.Settlements.ModelResult)
        Public BatchBookingsByResult As Dictionary(Of Guid, Models.Cashbook.Booking)
        Public Employments As IList(Of Models.Settlements.Employment)
        Public ExportOptionsByModel As Dictionary(Of Guid, Models.Settlements.ModelExportOptions)
        Public Holidays As Models.Holidays.HolidaysResult
        Public SurchargeGroups As Dictionary(Of Guid, Models.Settlements.SurchargeGroup)

    End Class

End Namespace
