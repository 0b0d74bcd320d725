' Holds the price and person limits for one room from a start date as a bindable object. Each
' setter writes its backing field and raises a change notification through the inherited
' OnPropertyChanged only when the new value differs from the stored one, so repeated equal
' assignments stay silent. Id is a plain auto-property and raises no notification.
Imports HumanResourcesEnums.Rooms

Namespace Rooms
    Public Class RoomCondition
        Inherits NotifierObject

        Public Property Id As Guid

        Private _roomId As Guid
        Public Property RoomId As Guid
            Get
                Return _roomId
            End Get
            Set(value As Guid)
                If _roomId <> value Then
                    _roomId = value
                    ' Listeners tell properties apart by this string, so it has to match the
                    ' property name exactly.
                    Call OnPropertyChanged("RoomId")
                End If
            End Set
        End Property

        Private _defaultPrice As Single
        Public Property DefaultPrice As Single
            Get
                Return _defaultPrice
            End Get
            Set(value As Single)
                ' Rounding happens before the comparison, so setting 9.999 stores 10 and notifies,
                ' while a later set to 10.004 also rounds to 10 and raises nothing.
                value = CSng(Math.Round(value, 2))
                If _defaultPrice <> value Then
                    _defaultPrice = value
                    Call OnPropertyChanged("DefaultPrice")
                End If
            End Set
        End Property

        Private _defaultPriceInterval As PriceIntervals
        Public Property DefaultPriceInterval As PriceIntervals
            Get
                Return _defaultPriceInterval
            End Get
            Set(value As PriceIntervals)
                ' Enum values compare by their underlying number, so only a switch to a different
                ' PriceIntervals member notifies.
                If _defaultPriceInterval <> value Then
                    _defaultPriceInterval = value
                    Call OnPropertyChanged("DefaultPriceInterval")
                End If
            End Set
        End Property

        Private _maximumPersons As Integer
        Public Property MaximumPersons As Integer
            Get
                Return _maximumPersons
            End Get
            Set(value As Integer)
                If _maximumPersons <> value Then
                    _maximumPersons = value
                    Call OnPropertyChanged("MaximumPersons")
                End If
            End Set
        End Property

        Private _minimumPersons As Integer
        Public Property MinimumPersons As Integer
            Get
                Return _minimumPersons
            End Get
            Set(value As Integer)
                If _minimumPersons <> value Then
                    _minimumPersons = value
                    Call OnPropertyChanged("MinimumPersons")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the nullable validity dates on Room, this is a plain Date, so a condition whose
        ''' start was never set holds Date.MinValue.
        ''' </summary>
        Private _validFrom As Date
        Public Property ValidFrom As Date
            Get
                Return _validFrom
            End Get
            Set(value As Date)
                If _validFrom <> value Then
                    _validFrom = value
                    Call OnPropertyChanged("ValidFrom")
                End If
            End Set
        End Property
    End Class
End Namespace
