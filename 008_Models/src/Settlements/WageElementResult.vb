' Result row for an assignment id and a wage element id, with the element's color, name and sort
' id; Value is Decimal here, whereas WageElement uses Double.
Namespace Settlements
  Public Class WageElementResult
#Region "Properties"
    Public Property AssignmentId As Guid
    Public Property WageElementId As Guid
    Public Property WageElementColor As Integer
    Public Property WageElementName As String
    Public Property WageElementSortId As Integer
    Public Property Value As Decimal
#End Region
  End Class
End Namespace
