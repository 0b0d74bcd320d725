' SettlementSource records a value tied to a model and a batch start; SettlementSourceResult ties
' a source model to a settlement with both a plain and a factored value.
Imports HumanResourcesEnums.Settlements

Namespace Settlements
  Public Class SettlementSource
#Region "Structors"
    ''' <summary>
    ''' Leaves every property at its default, including Id, unlike the other constructor.
    ''' </summary>
    Public Sub New()
      'Empty constructor
    End Sub

    ''' <summary>
    ''' Assigns a fresh Id and stores the already factorized value as Value; BatchId, ModelColor and
    ''' BatchName stay unset.
    ''' </summary>
    Public Sub New(batchStart As Date, factorizedValue As Decimal, modelId As Guid, modelName As String)
      Me.Id = Guid.NewGuid()
      Me.BatchStart = batchStart
      Me.Value = factorizedValue
      Me.ModelId = modelId
      Me.ModelName = modelName
    End Sub
#End Region

#Region "Properties"
    Public Property Id As Guid
    Public Property BatchId As Guid
    Public Property BatchStart As Date
    Public Property Value As Decimal
    Public Property ModelId As Guid
    Public Property ModelColor As Integer
    Public Property ModelName As String
    Public Property BatchName As String
#End Region


  End Class

  Public Class SettlementSourceResult

#Region "Properties"
    Public Property SettlementId As Guid
    Public Property SourceModelId As Guid
    Public Property SourceModelColor As Integer
    Public Property SourceModelName As String
    Public Property BatchName As String
    Public Property Value As Decimal
    Public Property FactoredValue As Decimal

#End Region


  End Class
End Namespace
