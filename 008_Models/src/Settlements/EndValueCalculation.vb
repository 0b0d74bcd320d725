' Stores one operator, value kind and decimal value tied to a model, with a sort id for ordering.
Imports HumanResourcesEnums.Settlements

Namespace Settlements
  Public Class EndValueCalculation

#Region "Properties"
    Public Property Id As Guid
    Public Property ModelId As Guid
    Public Property SortId As Integer
    ''' <summary>
    ''' Brackets are needed because Operator is a reserved word.
    ''' </summary>
    Public Property [Operator] As CalculationOperators
    Public Property ValueType As CalculationValueTypes
    Public Property Value As Decimal
#End Region

  End Class
End Namespace
