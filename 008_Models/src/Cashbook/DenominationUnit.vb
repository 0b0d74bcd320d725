' Holds one counted denomination line: a number of pieces (Amount) of a face Value, with
' TotalValue kept as their product. Setting Amount or Value recomputes the stored total and raises
' notifications for both that property and TotalValue, so bound views refresh the total without
' further calls.
Namespace Cashbook


    Public Class DenominationUnit
        Inherits NotifierObject

#Region "Properties"

        Private _UnitUID As Guid

        Public Property UnitUID As Guid
            Get
                Return _UnitUID
            End Get
            Set(value As Guid)
                ' Stores without comparing or raising OnPropertyChanged, unlike Amount and Value,
                ' so bound views see no change to this key.
                _UnitUID = value
            End Set
        End Property

        Private _DenominationUID As Guid

        Public Property DenominationUID As Guid
            Get
                Return _DenominationUID
            End Get
            Set(value As Guid)
                _DenominationUID = value
            End Set
        End Property

        Private _amount As Integer

        Public Property Amount As Integer
            Get
                Return _amount
            End Get
            Set(value As Integer)
                If _amount <> value Then
                    _amount = value
                    ' The Integer amount widens to Decimal, so Amount 4 with Value 0.50 gives a
                    ' TotalValue of 2.00.
                    _totalValue = value * _value
                    OnPropertyChanged("Amount")
                    OnPropertyChanged("TotalValue")
                End If
            End Set
        End Property

        Private _value As Decimal

        Public Property Value As Decimal
            Get
                Return _value
            End Get
            Set(value As Decimal)
                If _value <> value Then
                    _value = value
                    _totalValue = _amount * value
                    OnPropertyChanged("Value")
                    OnPropertyChanged("TotalValue")
                End If
            End Set
        End Property

        Private _totalValue As Decimal

        ''' <summary>
        ''' Read-only stored total that starts at 0 and changes only through the Amount and Value
        ''' setters.
        ''' </summary>
        Public ReadOnly Property TotalValue As Decimal
            Get
                Return _totalValue
            End Get
        End Property

#End Region

    End Class
End Namespace
