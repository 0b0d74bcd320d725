Imports HumanResourcesEnums.Rooms

Namespace Rooms
    Public Class ReservationSeatingPlan
        ''' <summary>
        ''' Raised after every assignment to ValidFrom or ValidUntil, even when the value is
        ''' unchanged.
        ''' </summary>
        Public Event ValiditySpanChanged(sender As ReservationSeatingPlan)

        Public Property Id As Guid
        Public Property ReservationId As Guid
        Public Property Name As String
        Public Property Note As String

        Public Property ValidFrom As Date?
            Get
                Return _validFrom
            End Get
            Set(value As Date?)
                ' A start later than the stored end moves the end forward up to the new start.
                If Not value Is Nothing AndAlso Not _validUntil Is Nothing AndAlso value > _validUntil Then
                    _validUntil = value
                End If
                _validFrom = value
                RaiseEvent ValiditySpanChanged(Me)
            End Set
        End Property
        Public Property ValidUntil As Date?
            Get
                Return _validUntil
            End Get
            Set(value As Date?)
                ' An end before the start is moved up to the start, so an end on the 9th against a
                ' start on the 10th is stored as the 10th.
                If Not value Is Nothing AndAlso Not _validFrom Is Nothing AndAlso value < _validFrom Then
                    value = _validFrom
                End If
                _validUntil = value
                RaiseEvent ValiditySpanChanged(Me)
            End Set
        End Property
        Private _validUntil As Date?
        Private _validFrom As Date?


        Public Property SeatingPlanId As Guid
        Public Property SeatingPlanDiagramData As Byte()
        Public Property SeatingPlanName As String
        Public Property SeatingPlanType As SeatingPlanTypes
    End Class
End Namespace
