' Converts between net and gross amounts for a tax rate given in percent, in matching Single and
' Decimal overloads. GetBruttoAmount and GetNettoAmount undo each other, and GetTaxAmount gives
' the difference between them.
Namespace Common
Public Class BruttoNettoCalculator
    Public Shared Function GetBruttoAmount(ByVal netto As Single, ByVal tax As Single) As Single
        ' A tax of 19 gives a multi of 1.19, so a netto of 100 yields 119, and GetNettoAmount
        ' divides 119 by the same 1.19 to get 100 back.
        Dim multi As Single = 1.0F + (tax / 100.0F)
        Return (netto * multi)
    End Function

    Public Shared Function GetNettoAmount(ByVal brutto As Single, ByVal tax As Single) As Single
        Return (brutto / (1.0F + (tax / 100.0F)))
    End Function

    Public Shared Function GetTaxAmount(ByVal netto As Single, ByVal tax As Single) As Single
        Return (netto * (tax / 100.0F))
    End Function

    Public Shared Function GetBruttoAmount(ByVal netto As Decimal, ByVal tax As Decimal) As Decimal
        Dim multi As Decimal = 1D + (tax / 100D)
        Return (netto * multi)
    End Function

    Public Shared Function GetNettoAmount(ByVal brutto As Decimal, ByVal tax As Decimal) As Decimal
        Return (brutto / (1D + (tax / 100D)))
    End Function

    Public Shared Function GetTaxAmount(ByVal netto As Decimal, ByVal tax As Decimal) As Decimal
        Return (netto * (tax / 100D))
    End Function

End Class
End Namespace
