' Value-type counterpart of EndValueCalculation that keeps only operator, value kind and value,
' with no ids or ordering.
Imports HumanResourcesEnums.Settlements

Namespace Settlements
  Public Structure EndValueCalculationStruct
    Public Property [Operator] As CalculationOperators
    Public Property ValueType As CalculationValueTypes
    Public Property Value As Decimal
  End Structure
End Namespace
