' Wraps a single EndValueCalculation so its operator, value and value type can be bound and
' edited. Each setter writes to the model only when the new value differs. It then calls
' OnCalculationChanged, which marks the model as changed in the repository's EndValueCalculations,
' raises PropertyChanged and invokes the setHasChanges callback supplied by the owner. When the
' wrapped calculation is Nothing, getters return defaults and setters change nothing.
Imports Models.Settlements

Namespace Settlements


    Public Class EndValueCalculationViewModel
        Inherits ViewModelBase

        Private _repository As ISettlementsUnitOfWork
        Private _setHasChanges As Action
        Private _calculation As EndValueCalculation

        Public ReadOnly Property Calculation As EndValueCalculation
            Get
                Return _calculation
            End Get
        End Property

        Public Sub New(repository As ISettlementsUnitOfWork, calculation As EndValueCalculation, setHasChanges As Action)
            _repository = repository
            _calculation = calculation
            _setHasChanges = setHasChanges
        End Sub

        Public Property [Operator] As HumanResourcesEnums.Settlements.CalculationOperators
            Get
                ' With no calculation, the enum's default value is returned instead of throwing.
                Return If(_calculation?.[Operator], CType(Nothing, HumanResourcesEnums.Settlements.CalculationOperators))
            End Get
            Set(value As HumanResourcesEnums.Settlements.CalculationOperators)
                ' Comparing first means that writing the same value again neither marks the model
                ' as changed nor triggers the callback.
                If _calculation IsNot Nothing AndAlso _calculation.[Operator] <> value Then
                    _calculation.[Operator] = value
                    OnCalculationChanged()
                End If
            End Set
        End Property

        Public Property Value As Decimal
            Get
                Return If(_calculation?.Value, 0D)
            End Get
            Set(value As Decimal)
                If _calculation IsNot Nothing AndAlso _calculation.Value <> value Then
                    _calculation.Value = value
                    OnCalculationChanged()
                End If
            End Set
        End Property

        Public Property ValueType As HumanResourcesEnums.Settlements.CalculationValueTypes
            Get
                Return If(_calculation?.ValueType, CType(Nothing, HumanResourcesEnums.Settlements.CalculationValueTypes))
            End Get
            Set(value As HumanResourcesEnums.Settlements.CalculationValueTypes)
                If _calculation IsNot Nothing AndAlso _calculation.ValueType <> value Then
                    _calculation.ValueType = value
                    OnCalculationChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' CallerMemberName fills propertyName with the calling property's name, so a call from the
        ''' Value setter raises PropertyChanged for "Value".
        ''' </summary>
        Private Sub OnCalculationChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            _repository.EndValueCalculations.MarkAsChanged(_calculation)
            OnPropertyChanged(propertyName)
            ' This runs last, after the model is flagged and listeners are notified.
            _setHasChanges.Invoke()
        End Sub


    End Class


End Namespace
