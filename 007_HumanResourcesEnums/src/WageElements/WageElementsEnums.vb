Namespace WageElements
    Public Enum Tax
        ''' <summary>
        ''' NoTax is 0, TaxCard 1 and Flat 2, and each German name below is an alias for one of
        ''' them.
        ''' </summary>
        NoTax
        TaxCard
        Flat
        Pausch = Flat
        SteuerfreiProZeitraum = NoTax
        SteuerkartePlusSoliPlusKirchensteuer = TaxCard
    End Enum

    Public Enum InsuranceFees
        NoFees
        WithFees
        SVFrei = NoFees
        SVPflichtig = WithFees
    End Enum

    Public Enum EmployeeBenefits
        ''' <summary>
        ''' NoBenefit, 0, is the only declared value, and KeinSachbezug just aliases it.
        ''' </summary>
        NoBenefit 'no benefit
        KeinSachbezug = NoBenefit
    End Enum

    Public Enum Tariffs
        LikeTariff
        MoreThanTariff
        Voluntary
        Tarif = LikeTariff
        Übertarif = MoreThanTariff
        Zusatzzahlung = Voluntary
    End Enum

    Public Enum TaxBase
        Gross
        Net
        Brutto = Gross
        Netto = Net
    End Enum

    ''' <summary>
    ''' The Byte base limits members to 0 through 255, and NoPayment, being 0, is the default.
    ''' </summary>
    Public Enum PaymentDayOptions As Byte
        NoPayment
        FirstDayOfMonth
        LastDayOfMonth
        FixedDay
        ''' <summary>
        ''' Undefined gets its own value, 4, after FixedDay at 3, so it is not the default, and the
        ''' German names below alias 0 through 3.
        ''' </summary>
        Undefined = 4
        NichtAuszahlen = NoPayment
        EsteTagMonat = FirstDayOfMonth
        LetzterTagMonat = LastDayOfMonth
        FesterTag = FixedDay
    End Enum

End Namespace
