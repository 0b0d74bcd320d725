Namespace WageElements
    Public Enum Tax
        NoTax
        TaxCard
        Flat
    End Enum

    Public Enum InsuranceFees
        NoFees
        WithFees
    End Enum

    Public Enum EmployeeBenefits
        NoBenefit 'no benefit
    End Enum

    Public Enum Tariffs
        LikeTariff
        MoreThanTariff
        Voluntary
    End Enum

    Public Enum TaxBase
        Gross
        Net
    End Enum

    ''' <summary>
    ''' The Byte base limits members to 0 through 255, and NoPayment, being 0, is the default.
    ''' </summary>
    Public Enum PaymentDayOptions As Byte
        NoPayment
        FirstDayOfMonth
        LastDayOfMonth
        FixedDay
        Undefined = 4
    End Enum

End Namespace
