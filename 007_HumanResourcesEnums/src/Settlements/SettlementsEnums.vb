Namespace Settlements
    ''' <summary>
    ''' Value is 0 and FactorizedValue is 1, so an unset field of this type means Value.
    ''' </summary>
    Public Enum ModelExportValues
        Value
        FactorizedValue
    End Enum

    Public Enum ModelExportFieldTypes
        Hours
        Days
        Amount
        ''' <summary>
        ''' The names below reuse Hours 0, Days 1 and Amount 2, so Tage equals Days, and ToString on
        ''' a shared value may return any of its names.
        ''' </summary>
        HourValue = Hours
        DayValue = Days
        ''' <summary>
        ''' NonAbsence is the only member here with its own value, 3, placed just after Amount.
        ''' </summary>
        NonAbsence = 3
        Betrag = Amount
        Tage = Days
        Stunden = Hours
    End Enum

    Public Enum CalculationValueTypes
        Fixed
        WorkdaysInSourceSpan
        AbsenceDaysInSourceSpan
        WorkdaysInBatch
        AbsenceDaysInBatch
        WorkAndAbsenceDaysInBatch
        Konstante = Fixed
        ''' <summary>
        ''' Members 0 through 5 are implicit, and 6 through 10 add values with no English name; the
        ''' aliases after them map back onto 0 through 5.
        ''' </summary>
        Monatsfaktor = 6
        Fehlzeiten = 7
        Zeitabgleich = 8
        ZeitabgleichAbValue = 9
        MonatsfaktorPlusFehlzeiten = 10
        FixerWert = Fixed
        Arbeitstage_Quellzeitraum = WorkdaysInSourceSpan
        Fehltage_Quellzeitraum = AbsenceDaysInSourceSpan
        Arbeitstage_Abrechnungszeitraum = WorkdaysInBatch
        Fehltage_Abrechnungszeitraum = AbsenceDaysInBatch
        Fehltage__Arbeitstage__Abrechnungszeitraum = WorkAndAbsenceDaysInBatch
    End Enum

    Public Enum ModelTargets
        SettlementOnly
        BatchExport
        EmploymentAccount
        PayrollProgram = BatchExport
        ''' <summary>
        ''' Buchung, 3, is the only target beyond the three English values, while PayrollProgram and
        ''' Export both equal BatchExport, 1.
        ''' </summary>
        Buchung = 3
        Employee = EmploymentAccount
        Export = BatchExport
        NoPosting = SettlementOnly
    End Enum

    ''' <summary>
    ''' FirstDayOfBatch is 0 and so the default booking date.
    ''' </summary>
    Public Enum ModelBookingDate
        FirstDayOfBatch
        LastDayOfBatch
        ModelBerechnungStart = FirstDayOfBatch
        First = FirstDayOfBatch
        Last = LastDayOfBatch
    End Enum

    ''' <summary>
    ''' Plus is 0, so an unset operator adds.
    ''' </summary>
    Public Enum CalculationOperators
        Plus
        Minus
        Multiply
        Divide
        Addieren = Plus
        Subtrahieren = Minus
        Multiplizieren = Multiply
        Dividieren = Divide
        Addition = Plus
        Subtraction = Minus
        Multiplication = Multiply
        Division = Divide
    End Enum
End Namespace
