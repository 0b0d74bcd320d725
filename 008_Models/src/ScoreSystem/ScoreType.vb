' Holds a score type's name, short name, sort position and color, plus enum-typed value and
' summary kinds and a default factor and value.
Imports HumanResourcesEnums

Namespace ScoreSystem
  Public Class ScoreType
#Region "Properties"
    Public Property Id As Guid
    Public Property Name As String
    Public Property Shortname As String
    Public Property SortId As Integer
    Public Property Color As Integer
    Public Property ValueTyp As ScoreDiagramValueTyp
    Public Property DefaultFactor As Single
    Public Property DefaultValue As Single
    Public Property SummaryTyp As ScoreSummaryTyp
#End Region
  End Class
End Namespace
