Namespace Settlements
    Public Enum ModelExportValues
        Value
        FactorizedValue
    End Enum

    Public Enum ModelExportFieldTypes
        Hours
        Days
        Amount
    End Enum

    Public Enum CalculationValueTypes
        Fixed
        WorkdaysInSourceSpan
        AbsenceDaysInSourceSpan
        WorkdaysInBatch
        AbsenceDaysInBatch
        WorkAndAbsenceDaysInBatch
    End Enum

    Public Enum ModelTargets
        SettlementOnly
        BatchExport
        EmploymentAccount
    End Enum

    ''' <summary>
    ''' FirstDayOfBatch is 0 and so the default booking date.
    ''' </summary>
    Public Enum ModelBookingDate
        FirstDayOfBatch
        LastDayOfBatch
    End Enum

    ''' <summary>
    ''' Plus is 0, so an unset operator adds.
    ''' </summary>
    Public Enum CalculationOperators
        Plus
        Minus
        Multiply
        Divide
    End Enum
End Namespace
