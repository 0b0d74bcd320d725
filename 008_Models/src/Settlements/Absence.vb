' Holds one absence record for an employment, giving its length in both days and hours, along with
' the absence type's id, color, export id and name, short name and enum kind.
Imports HumanResourcesEnums

Namespace Settlements
  Public Class Absence
#Region "Properties"
    Public Property Day As Date 'Fehlzeitstag/Starttag
    Public Property Days As Double
    Public Property EmploymentId As Guid
    Public Property Id As Guid
    Public Property Hours As Double
    Public Property TypeId As Guid
    Public Property TypeColor As Integer
    Public Property TypeExportId As Integer?
    Public Property TypeExportName As String
    Public Property TypeShortname As String
    Public Property Type As FehlgrundTyp
#End Region
  End Class
End Namespace
