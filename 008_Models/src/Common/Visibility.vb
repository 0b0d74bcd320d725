' Links an object, given by ObjectUID, to a factory and a department, and keeps their names and
' colors for display alongside the link kind.
Imports HumanResourcesEnums

Namespace Common
Public Class Visibility
    Public Property DepartmentColor As Integer
    Public Property DepartmentName As String
    Public Property DepartmentUID As Guid
    Public Property FactoryColor As Integer
    Public Property FactoryName As String
    Public Property FactoryUID As Guid
    Public Property ObjectUID As Guid

    ''' <summary>
    ''' Bitweises Feld für Filterung
    ''' </summary>
    Public Property LinkType As SichtbarkeitLinkTypen

    ''' <summary>
    ''' id in Datenbank
    ''' </summary>
    Public Property VisibilityUID As Guid
End Class
End Namespace
