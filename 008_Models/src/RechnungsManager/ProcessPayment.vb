Option Strict On

Namespace RechnungsManager
    ''' <summary>
    ''' Model zu Process Payment Table
    ''' </summary>
    Public Class ProcessPayment

        ''' <summary>
        ''' Single, not Decimal; under Option Strict it needs CDec before it can be assigned to a
        ''' Decimal amount.
        ''' </summary>
        Public Property Amount As Single
        Public Property BonId As Integer
        Public Property Day As Date
        Public Property Note As String
        Public Property ProcessId As Integer

    End Class

End Namespace
