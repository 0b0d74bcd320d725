' Link entity joining one Beschreibungen row to a Stellen row and an Ausschreibungen row, each
' optional through nullable keys, with an integer SortId.
Imports System.Data.Entity.Spatial

Public Class AusschreibungsBeschreibungen

#Region "Properties"

    Public Property ZuordnungUID As Guid
    Public Property BeschreibungUID As Guid
    Public Property StelleUID As Guid?
    Public Property AusschreibungUID As Guid?
    Public Property SortId As Integer
    Public Overridable Property Ausschreibungen As Ausschreibungen
    Public Overridable Property Beschreibungen As Beschreibungen
    Public Overridable Property Stellen As Stellen

#End Region ' Properties

End Class
