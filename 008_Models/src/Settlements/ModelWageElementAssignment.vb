' Links a model to a wage element by id, and also carries the element's color, name and sort id.
Namespace Settlements
  Public Class ModelWageElementAssignment
#Region "Properties"
    Public Property Id As Guid
    Public Property ModelId As Guid
    Public Property ElementId As Guid
    Public Property ElementColor As Integer
    Public Property ElementName As String
    Public Property ElementSortId As Integer
#End Region


  End Class
End Namespace
