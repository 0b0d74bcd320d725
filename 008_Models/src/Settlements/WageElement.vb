' Holds one dated wage element value with its validity start, an optional end date, and the
' element's id, color, name and sort id.
Namespace Settlements
  Public Class WageElement
#Region "Properties"
    Public Property Id As Guid
    Public Property Value As Double
    Public Property ValidFrom As Date
    Public Property ValidUntil As Date?
    Public Property WageElementId As Guid
    Public Property WageElementColor As Integer
    Public Property WageElementName As String
    Public Property WageElementSortId As Integer
#End Region
  End Class
End Namespace
