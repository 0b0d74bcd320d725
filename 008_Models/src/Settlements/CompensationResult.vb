' Pairs a compensation's id and day with its hours and the computed settlement value, copied in by
' the constructor.
Namespace Settlements

    Public Class CompensationResult

#Region "Compensation Information"

        Sub New()

        End Sub

        Public Sub New(compensation As Compensation, value As Decimal)
            CompensationId = compensation.Id
            Day = compensation.Day
            ' The compensation's own hours go here; the settlement value is kept apart in Value.
            CompensationValue = compensation.Hours
            Me.Value = value
        End Sub

        Public Property CompensationId As Guid
        Public Property Day As DateTime
        Public Property CompensationValue As Double

#End Region

#Region "Settlement Information"

        Public Property Value As Decimal

#End Region

    End Class

End Namespace
