' Links one card to one type by id, with its own default factor and default value.
Namespace ScoreSystem
  Public Class ScoreCardTypeAssignment
#Region "Properties"
    Public Property AssignmentId As Guid
    Public Property CardId As Guid
    Public Property TypeId As Guid
    Public Property DefaultFactor As Single
    Public Property DefaultValue As Single
#End Region

  End Class
End Namespace
