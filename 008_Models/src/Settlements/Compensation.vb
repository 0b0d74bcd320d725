Namespace Settlements

    ''' <summary>
    ''' Plain data holder with no logic; every property is a settable auto-property without
    ''' validation.
    ''' </summary>
    Public Class Compensation

        Public Property Id As Guid
        ''' <summary>
        ''' Stored as a full DateTime; nothing here strips the time of day.
        ''' </summary>
        Public Property Day As DateTime
        ''' <summary>
        ''' Copied into CompensationResult.CompensationValue.
        ''' </summary>
        Public Property Hours As Double
        Public Property SettlementModelId As Guid

    End Class

End Namespace
